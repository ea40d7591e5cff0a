using System;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.Runtime.InteropServices;
using System.Windows.Media;

using EnvDTE;
using EnvDTE80;

using Microsoft.VisualStudio.ComponentModelHost;
using Microsoft.VisualStudio.Editor;
using Microsoft.VisualStudio.Shell.Interop;
using Microsoft.VisualStudio.TextManager.Interop;

using Microsoft.VisualStudio.Text;
using Microsoft.VisualStudio.Text.Editor;
using Microsoft.VisualStudio.Text.Outlining;

namespace BelveNex.Outlines
{

    /// <summary>
    /// Reads folding regions from the editor view of an open document and returns them as
    /// SortedLists of Outline keyed by 1-based start line.
    /// </summary>
    public class Outlines
    {
        /// <summary>
        /// Service lookups depend on this field, so it must be assigned before any of them run. The
        /// public methods set it from their dte argument first.
        /// </summary>
        private DTE2 dte;


        public Outlines() { }

        /// <summary>
        /// An instance of <see cref="IOutliningManagerService"/> for the active document or null.
        /// </summary>
        private IOutliningManagerService OutliningManagerService
        {
            get { return GetComponentModelService<IOutliningManagerService>(); }
        }

        /// <summary>
        /// An instance of <see cref="IVsEditorAdaptersFactoryService"/> or null.
        /// </summary>
        private IVsEditorAdaptersFactoryService VsEditorAdaptersFactoryService
        {
            get { return GetComponentModelService<IVsEditorAdaptersFactoryService>(); }
        }

        /// <summary>
        /// Gets a <see cref="IComponentModel"/> service for the give type.
        /// </summary>
        /// <typeparam name="InterfaceType">The type of service to return.</typeparam>
        /// <returns>An instance of <typeparamref name="InterfaceType"/> or null.</returns>
        private InterfaceType GetComponentModelService<InterfaceType>() where InterfaceType : class
        {
            // ComponentModel is resolved twice here, once for the null check and once for the
            // call, and each access performs a new service query.
            return ComponentModel == null ? default(InterfaceType) : ComponentModel.GetService<InterfaceType>();
        }

        /// <summary>
        /// An instance of <see cref="IComponentModel"/> or null.
        /// </summary>
        private IComponentModel ComponentModel
        {
            get { return GetService<IComponentModel, SComponentModel>(); }
        }

        /// <summary>
        /// Returns an instance of the Visual Studio service or null.
        /// </summary>
        /// <typeparam name="InterfaceType">The .NET type of the service you're looking for.</typeparam>
        /// <typeparam name="ServiceType">The .NET type that represents the service.</typeparam>
        /// <returns>An instance of the Visual Studio service or null.</returns>
        private InterfaceType GetService<InterfaceType, ServiceType>() where InterfaceType : class
        {
            InterfaceType result = default(InterfaceType);
            // When dte is null or does not implement the OLE service provider, this yields null
            // and every lookup below comes back null.
            var sp = dte as Microsoft.VisualStudio.OLE.Interop.IServiceProvider;
            if (sp != null)
            {
                var sid = typeof(ServiceType).GUID;
                // Asks for IUnknown and casts afterwards, so a service that lacks InterfaceType
                // also gives null.
                var iid = Microsoft.VisualStudio.VSConstants.IID_IUnknown;

                IntPtr intPtr = IntPtr.Zero;
                if (Microsoft.VisualStudio.ErrorHandler.Succeeded(sp.QueryService(ref sid, ref iid, out intPtr)))
                {
                    try
                    {
                        result = Marshal.GetObjectForIUnknown(intPtr) as InterfaceType;
                    }
                    finally
                    {
                        // QueryService hands back an AddRef'd pointer. The runtime wrapper holds
                        // its own reference, so this release balances the one from the call.
                        Marshal.Release(intPtr);
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// An instance of <see cref="IVsRunningDocumentTable"/> or null.
        /// </summary>
        private IVsRunningDocumentTable RunningDocumentTable
        {
            get { return GetService<IVsRunningDocumentTable, SVsRunningDocumentTable>(); }
        }

        /// <summary>
        /// Gets the <see cref="IVsTextBuffer"/> associated with a specific file or null.
        /// </summary>
        /// <param name="filePath">The file path.</param>
        private IVsTextBuffer GetTextBuffer(string filePath)
        {
            IVsTextBuffer result = null;

            // Each access of RunningDocumentTable performs a fresh service query.
            if (RunningDocumentTable != null)
            {
                IVsHierarchy hierarchy;
                uint itemId;
                IntPtr docData = IntPtr.Zero;
                uint cookie;

                // RDT_NoLock finds the document without taking a table lock, so no matching unlock
                // call is made.
                if (Microsoft.VisualStudio.ErrorHandler.Succeeded(RunningDocumentTable.FindAndLockDocument((uint)_VSRDTFLAGS.RDT_NoLock, filePath, out hierarchy, out itemId, out docData, out cookie)) && docData != IntPtr.Zero)
                {
                    try
                    {
                        result = Marshal.GetObjectForIUnknown(docData) as IVsTextBuffer;
                    }
                    finally
                    {
                        // Releases the reference returned in docData. The wrapper obtained above
                        // keeps its own reference.
                        Marshal.Release(docData);
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// An instance of <see cref="IVsTextManager"/> or null.
        /// </summary>
        private IVsTextManager TextManager
        {
            get { return GetService<IVsTextManager, SVsTextManager>(); }
        }

        /// <summary>
        /// Gets the <see cref="ITextView"/> associated with a specific file or null.
        /// </summary>
        /// <param name="filePath">The file path.</param>
        /// <remarks>
        /// This function can only obtain an <see cref="ITextView"/> if the document is open.
        /// </remarks>
        private ITextView GetTextView(string filePath)
        {
            var buffer = GetTextBuffer(filePath);

            if (buffer != null)
            {
                if (TextManager != null)
                {
                    IVsTextView view;

                    // Passing 0 with the buffer asks for the most recently active view on that
                    // buffer. When no view exists the result is null and null is returned.
                    if (Microsoft.VisualStudio.ErrorHandler.Succeeded(TextManager.GetActiveView(0, buffer, out view)) && view != null)
                    {
                        if (VsEditorAdaptersFactoryService != null)
                        {
                            // Converts the legacy IVsTextView adapter into the WPF editor view
                            // that the outlining manager expects.
                            return VsEditorAdaptersFactoryService.GetWpfTextView(view);
                        }
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Gets the collapsed regions in a specific file or null.
        /// </summary>
        /// <param name="filePath">The file path.</param>
        private IEnumerable<ICollapsed> GetCollapsedRegions(string filePath)
        {
            var view = GetTextView(filePath);

            if (view != null)
            {
                if (OutliningManagerService != null)
                {
                    var manager = OutliningManagerService.GetOutliningManager(view);

                    if (manager != null)
                    {
                        var snapshot = view.TextBuffer.CurrentSnapshot;
                        // The span covers the whole snapshot, so regions from the entire document
                        // are returned.
                        var span = new SnapshotSpan(snapshot, 0, snapshot.Length);

                        return manager.GetCollapsedRegions(span);
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Gets all of the code outlining regions in a specific file or null.
        /// </summary>
        /// <param name="filePath">The file path.</param>
        private IEnumerable<ICollapsible> GetAllRegions(string filePath)
        {
            var view = GetTextView(filePath);

            if (view != null)
            {
                if (OutliningManagerService != null)
                {
                    var manager = OutliningManagerService.GetOutliningManager(view);

                    if (manager != null)
                    {
                        var snapshot = view.TextBuffer.CurrentSnapshot;
                        var span = new SnapshotSpan(snapshot, 0, snapshot.Length);

                        // Includes both expanded and collapsed regions.
                        return manager.GetAllRegions(span);
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Returns an empty list when dte or the active document is missing, when the file has no
        /// open view, or when any exception occurs. Every exception is swallowed by the catch
        /// below.
        /// </summary>
        public virtual System.Collections.SortedList GetOutlinedRegions(string Filename, DTE2 dte)
        {
            System.Collections.SortedList outlinedRegions = new System.Collections.SortedList();

            if (dte != null)
            {
                try {
                    if (dte.ActiveDocument != null && dte.ActiveDocument.FullName != null)
                    {
                        // Must be set before GetTextView, since every service lookup reads this
                        // field.
                        this.dte = dte;
                        var view = GetTextView(Filename);
                        if (view != null)
                        {
                            var buffer = view.TextBuffer;
                            var snapshot = buffer.CurrentSnapshot;
                            var regions = GetAllRegions(Filename);
                            // A null regions value throws here, and the catch returns whatever was
                            // collected so far.
                            foreach (var region in regions)
                            {
                                var extent = region.Extent;
                                // Maps the tracking span onto the same snapshot used for the line
                                // lookups, so positions and lines agree.
                                var span = extent.GetSpan(snapshot);
                                var start = span.Start;
                                var startLoc = start.Position;
                                var startLine = snapshot.GetLineFromPosition(startLoc);
                                int startLineIx = startLine.LineNumber;
                                // Column offset from the start of the line. For example, position
                                // 130 on a line starting at 120 gives offset 10.
                                int startLineOffset = startLoc - (int)startLine.Start;
                                var end = span.End;
                                var endLoc = end.Position;
                                var endLine = snapshot.GetLineFromPosition(endLoc);
                                int endLineIx = endLine.LineNumber;
                                int endLineOffset = endLoc - (int)endLine.Start;
                                Outline outline = new Outline();
                                // LineNumber is 0-based, and one is added to make it 1-based.
                                outline.StartLine = startLineIx + 1;
                                outline.EndLine = endLineIx + 1;
                                outline.StartLineOffset = startLineOffset;
                                outline.EndLineOffset = endLineOffset;
                                outline.BannerText = region.CollapsedForm.ToString();
                                outline.SpanText = region.CollapsedHintForm.ToString();
                                outline.IsExpanded = !region.IsCollapsed;
                                // SortedList.Add throws on a duplicate key, so a second region
                                // starting on the same line is skipped and the first one kept.
                                if (!outlinedRegions.ContainsKey(outline.StartLine))
                                    outlinedRegions.Add(outline.StartLine, outline);
                            }
                        }
                    }
                } catch {}
            }

            return outlinedRegions;
        }

        /// <summary>
        /// Has no try/catch, unlike GetOutlinedRegions. A null region set throws to the caller.
        /// </summary>
        public virtual System.Collections.SortedList GetCollapsedRegions(string Filename, DTE2 dte)
        {
            System.Collections.SortedList outlinedRegions = new System.Collections.SortedList();

            if (dte != null && dte.ActiveDocument != null && dte.ActiveDocument.FullName != null)
            {
                this.dte = dte;
                var view = GetTextView(Filename);
                if (view != null)
                {
                    var buffer = view.TextBuffer;
                    var snapshot = buffer.CurrentSnapshot;
                    var regions = GetCollapsedRegions(Filename);
                    // All items reported by GetCollapsedRegions are collapsed, so IsExpanded is
                    // set to false below without checking.
                    foreach (ICollapsed region in regions)
                    {
                        var extent = region.Extent;
                        var span = extent.GetSpan(snapshot);
                        var start = span.Start;
                        var startLoc = start.Position;
                        var startLine = snapshot.GetLineFromPosition(startLoc);
                        int startLineIx = startLine.LineNumber;
                        int startLineOffset = startLoc - (int)startLine.Start;
                        var end = span.End;
                        var endLoc = end.Position;
                        var endLine = snapshot.GetLineFromPosition(endLoc);
                        int endLineIx = endLine.LineNumber;
                        int endLineOffset = endLoc - (int)endLine.Start;
                        Outline outline = new Outline();
                        outline.StartLine = startLineIx + 1;
                        outline.EndLine = endLineIx + 1;
                        outline.StartLineOffset = startLineOffset;
                        outline.EndLineOffset = endLineOffset;
                        outline.BannerText = region.CollapsedForm.ToString();
                        outline.SpanText = region.CollapsedHintForm.ToString();
                        // Marks the rows as not mapped to document lines.
                        outline.StartRow = -1;
                        outline.EndRow = -1;
                        outline.IsExpanded = false;
                        // Of two regions starting on the same line, the first one is kept.
                        if (!outlinedRegions.ContainsKey(outline.StartLine))
                            outlinedRegions.Add(outline.StartLine, outline);
                    }
                }
            }

            return outlinedRegions;
        }
    }
}
