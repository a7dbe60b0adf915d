/*
 * Reads the outlining regions of an open editor document and returns them as Outline records in a
 * SortedList keyed by 1-based start line. Each public call first stores the DTE it is given, and
 * every service lookup then goes through that DTE as an OLE service provider: the running document
 * table yields the text buffer for a file path, the text manager gives the active view of that
 * buffer, the editor adapters turn it into a WPF text view, and the outlining manager for that
 * view yields the regions. Line and column positions are computed against the buffer's current
 * snapshot. Most failed lookups along the way end in an empty list rather than an error.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel.Design;
using System.Runtime.InteropServices;
using Microsoft.Win32;
using Microsoft.VisualStudio;

using Microsoft.VisualStudio.Shell.Interop;
using Microsoft.VisualStudio.ComponentModelHost;
using Microsoft.VisualStudio.OLE.Interop;

using Microsoft.VisualStudio.Text;
using Microsoft.VisualStudio.TextManager.Interop;
using Microsoft.VisualStudio.Editor;
using Microsoft.VisualStudio.Text.Editor;
using Microsoft.VisualStudio.Text.Outlining;

using TextSpan = Microsoft.VisualStudio.TextManager.Interop.TextSpan;
using IOLEServiceProvider = Microsoft.VisualStudio.OLE.Interop.IServiceProvider;
using EnvDTE;
using EnvDTE80;

namespace BelveNex.Outlines
{
    /// <summary>
    /// Holds no state besides the DTE, and each service property below queries again on every
    /// access, so nothing is cached between calls.
    /// </summary>
    public class Outlines
    {
        /// <summary>
        /// Stays null until a public method assigns it; before that GetService finds no provider
        /// and every service resolves to null.
        /// </summary>
        private DTE2 dte = null;

        // General
        private IOutliningManagerService OutliningManagerService
        {
            get
            {
                return GetComponentModelService<IOutliningManagerService>();
            }
        }

        private IVsEditorAdaptersFactoryService VsEditorAdaptersFactoryService
        {
            get
            {
                return GetComponentModelService<IVsEditorAdaptersFactoryService>();
            }
        }

        /// <summary>
        /// Returns null when the component model cannot be reached, instead of throwing.
        /// </summary>
        private ServiceType GetComponentModelService<ServiceType>()
                                    where ServiceType : class
        {
            return ComponentModel == null ?
                    default(ServiceType) : ComponentModel.GetService<ServiceType>();
        }

        private IComponentModel ComponentModel
        {
            get
            {
                return GetService<IComponentModel, SComponentModel>();
            }
        }

        /// <summary>
        /// Asks the DTE's OLE service provider for the service registered under the GUID of
        /// SOLEServiceType, requesting IUnknown, and casts the wrapped object to ServiceType; a
        /// failed query or a cast that does not match gives null.
        /// </summary>
        private ServiceType GetService<ServiceType, SOLEServiceType>() where ServiceType : class
        {
              ServiceType service = null;

              IOLEServiceProvider serviceProvider = dte as IOLEServiceProvider;
              if (serviceProvider != null)
              {
                  var serviceGuid = typeof(SOLEServiceType).GUID;
                  var interfaceGuid = VSConstants.IID_IUnknown;
                  IntPtr serviceInstance = IntPtr.Zero;
                  if (ErrorHandler.Succeeded(serviceProvider.QueryService(ref serviceGuid,
                                                                          ref interfaceGuid,
                                                                          out serviceInstance)))
                  {
                      try
                      {
                          service = Marshal.GetObjectForIUnknown(serviceInstance) as ServiceType;
                      }
                      finally
                      {
                          // GetObjectForIUnknown takes its own reference for the managed wrapper,
                          // so the raw pointer from QueryService is released here whether or not
                          // the cast succeeds.
                          Marshal.Release(serviceInstance);
                      }
                  }
              }
              return service;
        }

        private IVsRunningDocumentTable RunningDocumentTable
        {
            get
            {
                return GetService<IVsRunningDocumentTable,
                                  SVsRunningDocumentTable>();
            }
        }

        /// <summary>
        /// Returns null when the file is not in the running document table or its document data is
        /// not an IVsTextBuffer.
        /// </summary>
        private IVsTextBuffer GetTextBuffer(string filePath)
        {
            IVsTextBuffer textBuffer = null;

            // Retrieve the document's IVsTextBuffer
            if (RunningDocumentTable != null)
            {
                IVsHierarchy hierarchy;
                uint itemid;
                IntPtr docData;
                uint docCookie;

                // RDT_NoLock looks the document up without adding a read or edit lock, so no lock
                // has to be undone later; only the docData reference must be released.
                if (ErrorHandler.Succeeded(RunningDocumentTable.FindAndLockDocument(
                                                (uint)_VSRDTFLAGS.RDT_NoLock,
                                                filePath,
                                                out hierarchy,
                                                out itemid,
                                                out docData,
                                                out docCookie)))
                {
                    try
                    {
                        textBuffer = Marshal.GetObjectForIUnknown(docData)
                                            as IVsTextBuffer;
                    }
                    finally
                    {
                        // Release the reference obtained for the document data
                        Marshal.Release(docData);
                    }
                }
            }
            return textBuffer;
        }

        private IVsTextManager TextManager
        {
            get
            {
                return GetService<IVsTextManager, SVsTextManager>();
            }
        }

        /// <summary>
        /// Returns null unless the file is open, the text manager gives a view for its buffer and
        /// the adapter service is available.
        /// </summary>
        private ITextView GetTextView(string filePath)
        {
            IVsTextBuffer textBuffer = GetTextBuffer(filePath);
            if (textBuffer != null)
            {
                if (TextManager != null)
                {
                    IVsTextView textViewCurrent = null;

                    // Passing 0 for the focus flag lets a view of the buffer be returned even when
                    // that view does not have keyboard focus.
                    if (ErrorHandler.Succeeded(TextManager.GetActiveView(0,
                                                                         textBuffer,
                                                                         out textViewCurrent)))
                    {
                        if (textViewCurrent != null)
                        {
                            if (VsEditorAdaptersFactoryService != null)
                            {
                                return VsEditorAdaptersFactoryService.
                                                        GetWpfTextView(textViewCurrent);
                            }
                        }
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Returns an empty array rather than null when any step is unavailable, so callers can
        /// enumerate the result directly.
        /// </summary>
        private IEnumerable<ICollapsed> GetCollapsedRegions(string filePath)
        {
            ITextView textView = GetTextView(filePath);
            if (textView != null)
            {
                if (OutliningManagerService != null)
                {
                    IOutliningManager outliningManager = OutliningManagerService.
                                                            GetOutliningManager(textView);
                    if (outliningManager != null)
                    {
                        ITextSnapshot textSnapshot = textView.TextBuffer.CurrentSnapshot;
                        // Covers the whole current snapshot, from position 0 to its length, so
                        // every collapsed region in the buffer is included.
                        SnapshotSpan span = new SnapshotSpan(textSnapshot, 0,
                                                            textSnapshot.Length);
                        return outliningManager.GetCollapsedRegions(span);
                    }
                }
            }
            return new ICollapsed[0];
        }

        private IEnumerable<ICollapsible> GetAllRegions(string filePath)
        {
            ITextView textView = GetTextView(filePath);
            if (textView != null)
            {
                if (OutliningManagerService != null)
                {
                    IOutliningManager outliningManager = OutliningManagerService.
                                                            GetOutliningManager(textView);
                    if (outliningManager != null)
                    {
                        ITextSnapshot textSnapshot = textView.TextBuffer.CurrentSnapshot;
                        SnapshotSpan span = new SnapshotSpan(textSnapshot, 0, textSnapshot.Length );
                        return outliningManager.GetAllRegions(span);
                    }
                }
            }
            // Unlike the collapsed lookup, this path returns null; the foreach in
            // GetOutlinedRegions then throws, and its catch returns the list with nothing added.
            return null;
        }

        /// <summary>
        /// Requires an active document in dte, but reads the regions from the view of Filename,
        /// which need not be that document. Returns an empty list when dte is null or no view is
        /// found for the file.
        /// </summary>
        public virtual SortedList GetOutlinedRegions( string Filename, DTE2 dte )
        {
            SortedList outlines = new SortedList( );

            if( dte != null )
            {
                // Any exception from here on, including a duplicate start line, is swallowed, and
                // the list is returned with whatever entries were added before it.
                try
                {
                    if( dte.ActiveDocument != null )
                    {
                        if( dte.ActiveDocument.FullName != null )
                        {
                            // Must be stored before GetTextView, since every service lookup goes
                            // through this field.
                            this.dte = dte;

                            Outline outline;

                            ITextView textView = GetTextView( Filename );
                            if( textView != null )
                            {
                                ITextSnapshot snapshot = textView.TextBuffer.CurrentSnapshot;

                                // retrieve all regions
                                IEnumerable<ICollapsible> regions = GetAllRegions(Filename);

                                foreach (ICollapsible region in regions)
                                {
                                    ITrackingSpan trackingSpan = region.Extent;
                                    SnapshotSpan span = trackingSpan.GetSpan( snapshot );
                                    int spanStart = span.Start.Position;
                                    ITextSnapshotLine line = snapshot.GetLineFromPosition(spanStart);
                                    int startLine = line.LineNumber;
                                    // Offset is the column within the line: a span starting at
                                    // position 124 on a line that begins at 120 gives offset 4.
                                    int offset = spanStart - (int)line.Start;

                                    int spanEnd = span.End.Position;
                                    ITextSnapshotLine line2 = snapshot.GetLineFromPosition(spanEnd);
                                    int endLine = line2.LineNumber;
                                    // A snapshot span's end position is exclusive, so endOffset is
                                    // the column just after the region's last character on its end
                                    // line.
                                    int endOffset = spanEnd - (int)line2.Start;

                                    outline = new Outline( );

                                    outline.StartLine = startLine + 1;
                                    outline.EndLine = endLine + 1;
                                    outline.StartLineOffset = offset;
                                    outline.EndLineOffset = endOffset;
                                    // Banner and span text are whatever ToString returns for the
                                    // region's collapsed form and hint form objects.
                                    outline.BannerText = region.CollapsedForm.ToString();
                                    outline.SpanText = region.CollapsedHintForm.ToString();
                                    outline.IsExpanded = !region.IsCollapsed;

                                    // SortedList.Add throws ArgumentException when the key already
                                    // exists, so two regions that start on the same line cannot
                                    // both be stored; entries are kept in ascending start-line
                                    // order.
                                    outlines.Add( outline.StartLine, outline );
                                }
                            }
                        }
                    }
                }
                catch
                {}
            }

            return outlines;
        } // GetOutlinedRegions

        /// <summary>
        /// Computes the same positions as GetOutlinedRegions but only for collapsed regions, and
        /// has no try block, so exceptions such as a duplicate start line reach the caller.
        /// </summary>
        public virtual SortedList GetCollapsedRegions( string Filename, DTE2 dte )
        {
            SortedList outlines = new SortedList( );

            if( dte != null )
            {
                if( dte.ActiveDocument != null )
                {
                    if( dte.ActiveDocument.FullName != null )
                    {
                        this.dte = dte;

                        Outline outline;

                        ITextView textView = GetTextView( Filename );
                        if( textView != null )
                        {
                            ITextSnapshot snapshot = textView.TextBuffer.CurrentSnapshot;

                            // retrieve collapsed regions
                            IEnumerable<ICollapsed> regions = GetCollapsedRegions( Filename );

                            // Each ICollapsed is also an ICollapsible, so the loop reads the same
                            // members as the loop over all regions.
                            foreach (ICollapsible region in regions)
                            {
                                ITrackingSpan trackingSpan = region.Extent;
                                SnapshotSpan span = trackingSpan.GetSpan( snapshot );
                                int spanStart = span.Start.Position;
                                ITextSnapshotLine line = snapshot.GetLineFromPosition( spanStart );
                                int startLine = line.LineNumber;
                                int offset = spanStart - (int)line.Start;

                                int spanEnd = span.End.Position;
                                ITextSnapshotLine line2 = snapshot.GetLineFromPosition( spanEnd );
                                int endLine = line2.LineNumber;
                                int endOffset = spanEnd - (int)line2.Start;

                                outline = new Outline( );

                                outline.StartLine = startLine + 1;
                                outline.EndLine = endLine + 1;
                                outline.StartLineOffset = offset;
                                outline.EndLineOffset = endOffset;
                                outline.BannerText = region.CollapsedForm.ToString();
                                outline.SpanText = region.CollapsedHintForm.ToString();
                                // Rows are set to -1 here, while GetOutlinedRegions leaves them at
                                // 0.
                                outline.StartRow = - 1;
                                outline.EndRow = - 1;
                                // Every region here comes from the collapsed query, so it is
                                // marked collapsed without reading region.IsCollapsed.
                                outline.IsExpanded = false;

                                outlines.Add( outline.StartLine, outline );
                            } // foreach ICollapsible
                        } // textView != null
                    } // FullName != null
                } // ActiveDocument != null
            } // DTE != null

            return outlines;
        } // GetCollapsedRegions
    }
}
