// A stand-in for the Visual Studio host that gives the package only what it asks for.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using EnvDTE80;
using Microsoft.VisualStudio;
using Microsoft.VisualStudio.Shell.Interop;
using IOleServiceProvider = Microsoft.VisualStudio.OLE.Interop.IServiceProvider;

namespace VisualStudio.Host
{
    /// <summary>
    /// The site of the package: answers the services the package, BelveNex.SolutionEnumerator and
    /// BelveNex.Outlines ask for, over a solution folder of real files and an optional active document.
    /// SComponentModel, SVsRunningDocumentTable and SVsTextManager (asked by Outlines) have no simple
    /// answer without an editor and are not given, so Outlines finds no outlines.
    /// </summary>
    public sealed class HostServiceProvider : IOleServiceProvider, IServiceProvider
    {
        private readonly Dictionary<Guid, object> _services = new Dictionary<Guid, object>();

        /// <param name="solutionFolder">Folder whose project files and files make the solution; null for none.</param>
        /// <param name="activeDocumentPath">File shown as the active document; null for none.</param>
        public HostServiceProvider(string solutionFolder, string activeDocumentPath = null)
        {
            var solution = new SolutionFolder(solutionFolder, activeDocumentPath);
            Dte = StandIn.Make<DTE2>(new HostDte(this, solution), typeof(IOleServiceProvider));
            _services[typeof(EnvDTE.DTE).GUID] = Dte;
            _services[typeof(SDTE).GUID] = Dte;
            // No member of IVsUIShell is called; the package only fetches it.
            _services[typeof(SVsUIShell).GUID] = StandIn.Make<IVsUIShell>(new object());
            _services[typeof(SVsShellMonitorSelection).GUID] = StandIn.Make<IVsMonitorSelection>(new MonitorSelection(solutionFolder != null));
            _services[typeof(SVsSolution).GUID] = SolutionHierarchy.Make(solution);
        }

        /// <summary>The DTE2 the host gives for SDTE and EnvDTE.DTE.</summary>
        public DTE2 Dte { get; }

        public object GetService(Type serviceType)
        {
            object service;
            return _services.TryGetValue(serviceType.GUID, out service) ? service : null;
        }

        public int QueryService(ref Guid guidService, ref Guid riid, out IntPtr ppvObject)
        {
            object service;
            ppvObject = IntPtr.Zero;
            if (!_services.TryGetValue(guidService, out service))
            {
                return VSConstants.E_NOINTERFACE;
            }
            ppvObject = Marshal.GetIUnknownForObject(service);
            return VSConstants.S_OK;
        }
    }

    /// <summary>
    /// Answers IVsMonitorSelection: a cookie per UI context asked for; the SolutionExistsAndFullyLoaded
    /// context is active when the host was given a solution folder, no other context is.
    /// </summary>
    internal sealed class MonitorSelection
    {
        private readonly List<Guid> _contexts = new List<Guid>();
        private readonly bool _solutionLoaded;

        internal MonitorSelection(bool solutionLoaded)
        {
            _solutionLoaded = solutionLoaded;
        }

        public int GetCmdUIContextCookie(ref Guid rguidCmdUI, out uint pdwCmdUICookie)
        {
            if (!_contexts.Contains(rguidCmdUI))
            {
                _contexts.Add(rguidCmdUI);
            }
            pdwCmdUICookie = (uint)_contexts.IndexOf(rguidCmdUI) + 1;
            return VSConstants.S_OK;
        }

        public int IsCmdUIContextActive(uint dwCmdUICookie, out int pfActive)
        {
            bool active = _solutionLoaded && _contexts[(int)dwCmdUICookie - 1] == VSConstants.UICONTEXT.SolutionExistsAndFullyLoaded_guid;
            pfActive = active ? 1 : 0;
            return VSConstants.S_OK;
        }
    }
}
