using System;
using TileLib;

namespace Buddies
{
    public class Tile : BaseTile
    {
        private Buddies Content;

        public override System.Windows.Controls.UserControl Load()
        {
            Content = new Buddies();
            Caption = "Buddies";
            Icon = new System.Windows.Media.Imaging.BitmapImage(new Uri("/Buddies;component/Resources/online.png", UriKind.Relative));
            // Buddies raises its height from its first load on, so the handler is attached before it.
            Content.HeightChangedEvent += height => Content.Height = height;
            Content.Load();
            return Content;
        }
    }
}
