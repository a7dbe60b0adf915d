using System.Windows;
using System.Windows.Input;

namespace MyCustomControls
{
    /// <summary>The base of the program's windows: caption, size and start position as plain settings, and OK / Cancel / load-complete events.</summary>
    public class CustomWindow : Window
    {
        public static readonly RoutedEvent OkSelectedEvent =
            EventManager.RegisterRoutedEvent("OkSelected", RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(CustomWindow));
        public static readonly RoutedEvent CancelSelectedEvent =
            EventManager.RegisterRoutedEvent("CancelSelected", RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(CustomWindow));
        public static readonly RoutedEvent LoadCompleteEvent =
            EventManager.RegisterRoutedEvent("LoadComplete", RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(CustomWindow));

        public CustomWindow()
        {
            Loaded += delegate { RaiseEvent(new RoutedEventArgs(LoadCompleteEvent)); };
        }

        public event RoutedEventHandler OkSelected
        {
            add { AddHandler(OkSelectedEvent, value); }
            remove { RemoveHandler(OkSelectedEvent, value); }
        }

        public event RoutedEventHandler CancelSelected
        {
            add { AddHandler(CancelSelectedEvent, value); }
            remove { RemoveHandler(CancelSelectedEvent, value); }
        }

        public event RoutedEventHandler LoadComplete
        {
            add { AddHandler(LoadCompleteEvent, value); }
            remove { RemoveHandler(LoadCompleteEvent, value); }
        }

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

        // Enter selects OK and Escape selects Cancel, unless a control has already used the key
        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.Key == Key.Enter)
            {
                RaiseEvent(new RoutedEventArgs(OkSelectedEvent));
            }
            else if (e.Key == Key.Escape)
            {
                RaiseEvent(new RoutedEventArgs(CancelSelectedEvent));
            }
        }
    }
}
