using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Imaging;

namespace DigitalClock
{
    public partial class Flyout : System.Windows.Controls.UserControl
    {
        System.Windows.Threading.DispatcherTimer timer;  //Timer object 
        
        public Flyout()
        {
            // "InitializeComponent" loads the current xaml.
            InitializeComponent();
        }
        
        private void UserControl_Loaded(object sender, RoutedEventArgs e)
        {
            // Calculate the rotated angle of three needle.
            S.Angle = DateTime.Now.Second * 6;
            // Minute hand steps 6 degrees once a minute, with no share of the seconds.
            M.Angle = DateTime.Now.Minute * 6;
            // Hour hand moves 30 degrees per hour plus half a degree per minute; at 15:30 this is
            // 450 + 15 = 465, which draws the same as 105 since a rotation wraps every 360
            // degrees.
            H.Angle = DateTime.Now.Hour * 30 + DateTime.Now.Minute * 0.5;

            // Set the "TimeTextBlock" with current time.
            TimeTextBlock.Text = DateTime.Now.ToShortTimeString();

            Random random = new Random(System.Environment.TickCount);
            switch (DateTime.Now.Month)
            {
                case 1:
                case 2:
                case 12:
                    // Next(1, 7) returns 1 to 6, matching the six pictures per season in the
                    // resources.
                    CalPic.Source = new BitmapImage(new Uri("/DigitalClock;component/Resources/WinterPic" + random.Next(1, 7) + ".png", UriKind.Relative));
                    break;
                case 3:
                case 4:
                case 5:
                    CalPic.Source = new BitmapImage(new Uri("/DigitalClock;component/Resources/SpringPic" + random.Next(1, 7) + ".png", UriKind.Relative));
                    break;
                case 6:
                case 7:
                case 8:
                    CalPic.Source = new BitmapImage(new Uri("/DigitalClock;component/Resources/SummerPic" + random.Next(1, 7) + ".png", UriKind.Relative));
                    break;
                case 9:
                case 10:
                case 11:
                    CalPic.Source = new BitmapImage(new Uri("/DigitalClock;component/Resources/FallPic" + random.Next(1, 7) + ".png", UriKind.Relative));
                    break;
                // Month is always 1 to 12, so this branch is never taken.
                default:
                    break;
            }
            // To update time in every second , you need a timer.
            timer = new System.Windows.Threading.DispatcherTimer();
            // Here,we set the "Interval" of the timer.
            timer.Interval = TimeSpan.FromSeconds(1);
            // Once timeout, the timer will trigger the target function in tick event handler.
            timer.Tick += new EventHandler(timer_Tick);
            // Each Loaded makes and starts a new timer and Unloaded stops it, so the two must come
            // in pairs.
            timer.Start();
        }

        private void timer_Tick(object sender, EventArgs e)
        {
            //Rotate the three needle of clock
            S.Angle = DateTime.Now.Second * 6;
            M.Angle = DateTime.Now.Minute * 6;
            H.Angle = DateTime.Now.Hour * 30 + DateTime.Now.Minute * 0.5;

            //Update the flyout content , every time when the timer timeout.
            TimeTextBlock.Text = DateTime.Now.ToShortTimeString();
        }

        private void UserControl_Unloaded(object sender, RoutedEventArgs e)
        {
            //stop timer.
            timer.Stop();
        }
    }
}
