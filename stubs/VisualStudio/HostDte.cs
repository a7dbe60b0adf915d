// A stand-in for the Visual Studio host that gives the package only what it asks for.
using System;
using System.Collections.Generic;
using EnvDTE;

namespace VisualStudio.Host
{
    /// <summary>
    /// Answers the DTE2 members the project's code calls: Solution, ActiveDocument, SelectedItems, Events,
    /// Properties(category, page), MainWindow, StatusBar, Version, and QueryService for
    /// the code that asks the DTE itself for services.
    /// </summary>
    internal sealed class HostDte
    {
        private readonly HostServiceProvider _host;
        private readonly SolutionFolder _solution;
        private readonly Dictionary<string, object> _propertyValues = new Dictionary<string, object>();

        internal HostDte(HostServiceProvider host, SolutionFolder solution)
        {
            _host = host;
            _solution = solution;
            SelectedItems = solution.Selection;
            Events = StandIn.Make<Events>(new HostEvents());
            MainWindow = StandIn.Make<Window>(new MainWindowOfHost());
            StatusBar = StandIn.Make<StatusBar>(new StatusLine());
            _propertyValues["FontsAndColors|TextEditor|FontFamily"] = "Consolas";
            _propertyValues["FontsAndColors|TextEditor|FontSize"] = (short)10;
            _propertyValues["FontsAndColors|TextEditor|FontsAndColorsItems"] = StandIn.Make<FontsAndColorsItems>(new EditorColors());
        }

        public Solution Solution => _solution.Face;

        public Document ActiveDocument => _solution.ActiveDocument?.Face;

        public SelectedItems SelectedItems { get; }

        public Events Events { get; }

        public Window MainWindow { get; }

        public StatusBar StatusBar { get; }

        public string Version => "17.0";

        public Properties get_Properties(string Category, string Page)
        {
            return StandIn.Make<Properties>(new PropertyPage(_propertyValues, Category + "|" + Page + "|"));
        }

        public int QueryService(ref Guid guidService, ref Guid riid, out IntPtr ppvObject)
        {
            return _host.QueryService(ref guidService, ref riid, out ppvObject);
        }
    }

    /// <summary>
    /// Answers Events.GetObject with no object (the host raises no project events) and Events.SolutionEvents.
    /// </summary>
    internal sealed class HostEvents
    {
        public object GetObject(string Name) => null;

        public SolutionEvents SolutionEvents { get; } = StandIn.Make<SolutionEvents>(new SolutionEventSource());
    }

    /// <summary>
    /// The solution events the package attaches to. The host's solution is open from the start and stays
    /// open, so neither is raised.
    /// </summary>
    internal sealed class SolutionEventSource
    {
        public event _dispSolutionEvents_OpenedEventHandler Opened;

        public event _dispSolutionEvents_AfterClosingEventHandler AfterClosing;
    }

    /// <summary>The host has no window of its own.</summary>
    internal sealed class MainWindowOfHost
    {
        public IntPtr HWnd => IntPtr.Zero;
    }

    /// <summary>The status bar text goes to the console.</summary>
    internal sealed class StatusLine
    {
        public string Text
        {
            set { Console.WriteLine("[status] " + value); }
        }
    }

    /// <summary>
    /// Answers Properties.Item(name) over the host's option values, kept by category, page and name.
    /// </summary>
    internal sealed class PropertyPage
    {
        private readonly Dictionary<string, object> _values;
        private readonly string _prefix;

        internal PropertyPage(Dictionary<string, object> values, string prefix)
        {
            _values = values;
            _prefix = prefix;
        }

        public Property Item(object index)
        {
            return StandIn.Make<Property>(new PropertyValue(_values, _prefix + index));
        }
    }

    /// <summary>Answers Property.Value (and Property.Object with the same): what was set, 0 before that.</summary>
    internal sealed class PropertyValue
    {
        private readonly Dictionary<string, object> _values;
        private readonly string _key;

        internal PropertyValue(Dictionary<string, object> values, string key)
        {
            _values = values;
            _key = key;
        }

        public object Value
        {
            get
            {
                object value;
                return _values.TryGetValue(_key, out value) ? value : 0;
            }
            set { _values[_key] = value; }
        }

        public object Object => Value;
    }

    /// <summary>
    /// Answers FontsAndColorsItems.Item(name) of the text editor with a plain light scheme: the display
    /// item's Foreground and Background as OLE colours (0x00BBGGRR) and Bold.
    /// </summary>
    internal sealed class EditorColors
    {
        private static readonly Dictionary<string, uint> Foregrounds = new Dictionary<string, uint>
        {
            { "Plain Text", 0x000000 }, { "Keyword", 0xFF0000 }, { "Comment", 0x008000 }, { "String", 0x1515A3 }, { "Line Number", 0xAF912B }
        };

        public ColorableItems Item(object index)
        {
            return StandIn.Make<ColorableItems>(new ColorItem { Foreground = Foregrounds[(string)index] });
        }
    }

    /// <summary>One display item's colours: on white, not bold.</summary>
    internal sealed class ColorItem
    {
        public uint Foreground { get; set; }

        public uint Background { get; } = 0xFFFFFF;

        public bool Bold => false;
    }
}
