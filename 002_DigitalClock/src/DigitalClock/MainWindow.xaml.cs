using System;
using System.Windows;
using TileLib;

namespace DigitalClock
{
    public partial class DigitalClock : System.Windows.Controls.UserControl
    {
        /// <summary>
        /// DispatcherTimer ticks on the UI thread, so the handler may set the text blocks directly.
        /// </summary>
        System.Windows.Threading.DispatcherTimer timer;  //Timer object 
        public Flyout flyout;

        public DigitalClock()
        {
            // "InitializeComponent" loads the current xaml.
            InitializeComponent();
        }

        public void Load()
        {
            // The flyout is made once here and reused by every ShowFlyout, so Load must run before
            // the flyout is opened.
            flyout = new Flyout();
            // After loading the current xaml compenent to your tile, the "TimeTextBlock" and "DateTextBlock" will set shows the current time.
            TimeTextBlock.Text = DateTime.Now.ToShortTimeString() + ",";
            // The "m" format gives the culture's month and day, e.g. "May 14" in en-US; with the
            // comma above the tile reads "3:05 PM,May 14".
            DateTextBlock.Text = DateTime.Now.ToString("m");
            // To update time in every second , you need a timer.
            timer = new System.Windows.Threading.DispatcherTimer();
            // Here,we set the "Interval" of the timer.
            timer.Interval = TimeSpan.FromSeconds(1);
            // Once timeout, the timer will trigger the target function in tick event handler.
            timer.Tick += new EventHandler(timer_Tick);
            timer.Start();
        }

        public void Unload()
        {
            // Stop the timer when the tile is closing.
            timer.Stop();
        }

        private void timer_Tick(object sender, EventArgs e)
        {
            //Update the tile time info, every time when the timer timeout.
            TimeTextBlock.Text = DateTime.Now.ToShortTimeString() + ",";
            DateTextBlock.Text = DateTime.Now.ToString("m");
        }
    }

    public class Tile : BaseTile
    {
        //Create a expamle tile
        private DigitalClock Content;

        public override System.Windows.Controls.UserControl Load()
        {
            Content = new DigitalClock();
            Caption = "Clock";
            Icon = new System.Windows.Media.Imaging.BitmapImage(new Uri("/DigitalClock;component/Resources/Icon.png", UriKind.Relative));
            Content.Load();
            return Content;
        }

        public override void ShowFlyout()
        {
            // If you double click the tile,flyout will come out to the screen.
            FlyoutContent = Content.flyout;
            base.ShowFlyout();
        }

        public override void ShowOptions()
        {
            // If you right click the tile,options will show to you.
            base.ShowOptions();
        }

        public override void ChangeSide(int side)
        {
            // If you change the side of the screen where tile is docked,tile will automatically change .
            base.ChangeSide(side);
        }

        public override void Unload()
        {
            // If tile is no longer shown, Unload() will be called.
            base.Unload();
            // Content.Unload stops the timer made in Load; it throws if Load never ran, as the
            // timer is still null.
            Content.Unload();
        }
    }
}
