using System.Windows;

namespace MyCustomControls
{
    /// <summary>The base of the program's windows: caption, size and start position as plain settings.</summary>
    public class CustomWindow : Window
    {
        public string Caption
        {
            get
            {
                return Title;
            }
            set
            {
                Title = value;
            }
        }

        public bool AllowResize
        {
            get
            {
                return ResizeMode != ResizeMode.NoResize;
            }
            set
            {
                ResizeMode = value ? ResizeMode.CanResize : ResizeMode.NoResize;
            }
        }

        public WindowStartupLocation StartupLocation
        {
            get
            {
                return WindowStartupLocation;
            }
            set
            {
                WindowStartupLocation = value;
            }
        }

        public double WindowWidth
        {
            get
            {
                return Width;
            }
            set
            {
                Width = value;
            }
        }

        public double WindowHeight
        {
            get
            {
                return Height;
            }
            set
            {
                Height = value;
            }
        }

        public bool ShowDottedFrameWhilstDragging { get; set; }
        public bool DropShadow { get; set; }
        public bool ShowTitleBar { get; set; }
        public double OpacityDuringDrag { get; set; }
    }
}
