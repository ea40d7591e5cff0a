/*
 * Walks a Visual Studio solution through the IVsHierarchy interop interface and reports each item
 * to subscribers of the Changed event, who create the TreeNodes and hand them back. LoadSolution
 * gets the solution hierarchy from the DTE's service provider and starts a depth-first walk at its
 * root item. An item that roots a nested project hierarchy is not added itself; the walk restarts
 * inside that hierarchy under the same parent node. For each item AddNodeToTreeView raises the
 * event, then sets the node's image from the shared ImageList, whose icons are keyed by file
 * extension and open/closed state. Missing icons come from the hierarchy's image list, then its
 * icon handles, then the shell, and are converted to bitmaps before being stored.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using Microsoft.VisualStudio.Shell.Interop;
using Microsoft.VisualStudio.OLE.Interop;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Reflection;
using System.Threading;

using VSConstants = Microsoft.VisualStudio.VSConstants;
using ErrorHandler = Microsoft.VisualStudio.ErrorHandler;
using EnvDTE80;

namespace BelveNex.SolutionEnumerator
{
    /// <summary>
    /// One instance holds the DTE, the target ImageList and the trace state; _traceIndent and the
    /// trace writer are shared by every level of the recursive walk.
    /// </summary>
    public class EnumerateSolution
    {

        #region Event definition
        /// <summary>
        /// The event delegate definition
        /// </summary>
        public delegate void NodeAdded(TreeNode ParentNode,out TreeNode Node,object Item,string Name,string Path, out int CloseIconIndex);

        /// <summary>
        /// Custom accessors let handlers attach and detach without a lock while the walk may be
        /// raising the event.
        /// </summary>
        public event NodeAdded Changed
        {
            add
            {
                // Lock-free add: read the current delegate, build a combined one, and install it
                // only if the field still holds what was read.
                NodeAdded handler = _changed;
                NodeAdded compareHandler;
                do
                {
                    compareHandler = handler;
                    // CompareExchange returns the field's value before the call; if another thread
                    // changed it in between, that value differs from compareHandler and the loop
                    // retries with it.
                    handler = Interlocked.CompareExchange(ref this._changed, (NodeAdded) Delegate.Combine(compareHandler, value), compareHandler);
                }
                while ((object)handler != (object)compareHandler);
            }
            remove
            {
                // Same retry pattern as add, but Delegate.Remove strips the handler; removing a
                // handler that was never added leaves the list unchanged.
                NodeAdded handler = _changed;
                NodeAdded compareHandler;
                do
                {
                    compareHandler = handler;
                    handler = Interlocked.CompareExchange(ref this._changed, (NodeAdded) Delegate.Remove(compareHandler, value), compareHandler);
                }
                while ((object)handler != (object)compareHandler);
            }
        }
        #endregion

        /// <summary>
        /// Backing delegate for Changed; AddNodeToTreeView invokes it once per added item, so a
        /// handler should be attached before LoadSolution runs.
        /// </summary>
        private NodeAdded _changed;

        private DTE2 _dte;
        /// <summary>
        /// Spaces of indent for trace lines; each level adds 2 on entry and the caller subtracts 2
        /// after the child returns.
        /// </summary>
        private int _traceIndent;
        /// <summary>
        /// Opened in LoadSolution only when _trace is true and closed after the walk.
        /// </summary>
        private StreamWriter _TraceStreamWriter;
        /// <summary>
        /// The caller's ImageList; indexes returned by the icon helpers are positions in it and go
        /// straight into TreeNode.ImageIndex.
        /// </summary>
        private ImageList _treeViewImageList;
        
        private const int MAX_PATH = 260;
        /// <summary>
        /// Returned by every icon lookup that finds nothing; GetTreeNodeImageIndex tests for it to
        /// move to the next source.
        /// </summary>
        private const int IMAGE_NONE = -1;
        /// <summary>
        /// As unsigned values, NIL is 0xFFFFFFFF and ends a child or sibling chain, while ROOT is
        /// 0xFFFFFFFE and addresses the hierarchy's top item.
        /// </summary>
        private const uint VSITEMID_NIL = unchecked((uint)(-1));
        private const uint VSITEMID_ROOT = unchecked((uint)(-2));
        /// <summary>
        /// Gates all trace output, both the log file in LoadSolution and the lines written in
        /// AddNodeToTreeView.
        /// </summary>
        private bool _trace=false;

        /// <summary>
        /// available node open/close states
        /// </summary>
        private enum NodeStates
        {
            /// <summary>
            /// The enum member names appear in ImageList keys, such as "cs_Open" and "cs_Closed".
            /// </summary>
            Open=1,
            Closed=2
        }
        public EnumerateSolution(DTE2 dte, ImageList imgList,bool trace)
        {
            this._dte = dte;
            this._treeViewImageList = imgList;
        }
        /// <summary>
        /// Returns the full path of a newly created empty file in the temp folder, for example
        /// "&lt;temp&gt;\&lt;guid&gt;.log" for "log". Creating the file claims the name. A name
        /// that already exists, or a create that throws, just leads to another GUID, so the loop
        /// ends only once a create succeeds.
        /// </summary>
        private string GetTempFile(string fileExtension)
        {
            string filepath = Path.GetTempPath();
            string fn = string.Empty;

            while (true)
            {
                fn = string.Format("{0}.{1}",Guid.NewGuid().ToString(),fileExtension);
                fn = Path.Combine(filepath,fn);
                if (false == System.IO.File.Exists(fn))
                {
                    try
                    {
                        FileStream fs = System.IO.File.Create(fn);
                        fs.Close();
                        break;
                    }
                    catch (Exception ex)
                    {
                        //do nothing
                    }
                }
            }
            return fn;
        }


        /// <summary>
        /// LoadIcons becomes HarvestIcons, which allows icons to be extracted from the hierarchy or
        /// shell; visibleNodesOnly restricts the walk to the visible child and sibling properties.
        /// </summary>
        public void LoadSolution(bool LoadIcons,bool visibleNodesOnly)
        {
            // Resets indentation so a repeated load starts its trace at the left margin.
            _traceIndent =1;

            try
            {
                // Get the solution from the DTE object, which 
                // implements the IServiceProvider interface. 
                Microsoft.VisualStudio.OLE.Interop.IServiceProvider serviceProvider = (Microsoft.VisualStudio.OLE.Interop.IServiceProvider)this._dte;
                // The solution service is queried for IVsSolution, and the same object is then
                // used through its IVsHierarchy interface.
                IVsHierarchy solutionHierarchy = (IVsHierarchy)GetService(serviceProvider,
                    typeof(SVsSolution), typeof(IVsSolution));

                if (_trace == true)
                    _TraceStreamWriter = new StreamWriter(GetTempFile("log"));

                // A null parent makes the solution's own node a top-level node of the tree.
                ProcessHierarchy(solutionHierarchy,null,LoadIcons, visibleNodesOnly);

                if (_trace == true)
                    _TraceStreamWriter.Close();
            }
            catch (Exception ex)
            {
                // Any exception, including HRESULT failures from GetService or ThrowOnFailure,
                // stops the walk there; nodes already added stay in place.
                MessageBox.Show(ex.ToString());
            }
        }
        /// <summary>
        /// Every hierarchy, nested projects included, is entered at VSITEMID_ROOT with recursion
        /// level 0 and hierIsSolution true.
        /// </summary>
        private void ProcessHierarchy(IVsHierarchy hierarchy, TreeNode Parent,bool HarvestIcons, bool visibleNodesOnly)
        {
            ProcessHierarchyNodeRecursively(hierarchy, VSITEMID_ROOT, 0, true,Parent,HarvestIcons,visibleNodesOnly);
        }

        /// <summary>
        /// Called to process a Microsoft.VisualStudio.Shell.Interop.VSITEMID node in a project hierarchy.
        /// </summary>
        /// <param name="hierarchy">project hierarchy</param>
        /// <param name="itemId">VSITEMID of the node</param>
        /// <param name="recursionLevel">how deeply nested the node is (used for reporting)</param>
        /// <param name="hierIsSolution">Determines whether the hierarchy is the solution</param>
        private TreeNode ProcessHierarchyNodeRecursively(IVsHierarchy hierarchy, uint itemId, int recursionLevel,bool hierIsSolution,TreeNode ParentNode, bool HarvestIcons,bool visibleNodesOnly)
        {
            int hr;
            IntPtr nestedHierarchyObj = IntPtr.Zero;
            uint nestedItemId = 0;
            object pVar = null;
            uint curSiblingItemId;
            Guid hierGuid;
            IVsHierarchy nestedHierarchy;
            TreeNode Node=null;


            hr = hierarchy.GetProperty(itemId, (int)__VSHPROPID.VSHPROPID_TypeGuid, out pVar);

            // QI the hierarchy for the IVsHierarchy interface
            hierGuid = typeof(IVsHierarchy).GUID;
            // Asks whether this item is the root of another hierarchy, such as a project inside
            // the solution, and returns an IUnknown pointer for its IVsHierarchy interface.
            hr = hierarchy.GetNestedHierarchy(itemId,ref hierGuid, out nestedHierarchyObj, out nestedItemId);
            // Only a nested item ID of ROOT counts as a nested hierarchy; in that case this item
            // is not added, its subtree comes from the nested walk, and the method returns null.
            if ((hr == VSConstants.S_OK) && (nestedHierarchyObj  != IntPtr.Zero) && (nestedItemId==VSITEMID_ROOT))
            {
                // Release unmanaged references
                nestedHierarchy = System.Runtime.InteropServices.Marshal.GetObjectForIUnknown(nestedHierarchyObj) as IVsHierarchy;
                // The runtime wrapper keeps its own COM reference, so the reference handed out by
                // GetNestedHierarchy is released right away.
                System.Runtime.InteropServices.Marshal.Release(nestedHierarchyObj);
                if (nestedHierarchy != null)
                {
                    ProcessHierarchy(nestedHierarchy,ParentNode,HarvestIcons, visibleNodesOnly);
                }
            }
            else
            {
                // Undone by the caller after this call returns.
                _traceIndent += 2;
                recursionLevel++;
                ////////////////////////
                // Add item to solution folder
                //
                Node = AddNodeToTreeView(hierarchy,itemId,ParentNode,HarvestIcons);
                ////////////////////////

                // Get the first child of the node
                hr = hierarchy.GetProperty(itemId,(((visibleNodesOnly != true) && ((hierIsSolution!=true)||(recursionLevel!=1))) ? (int)__VSHPROPID.VSHPROPID_FirstChild : (int)__VSHPROPID.VSHPROPID_FirstVisibleChild), out pVar);


                // Walks the sibling chain of the first child; each child is handled recursively
                // with Node as its parent.
                while (hr == VSConstants.S_OK && pVar != null)
                {
                    // The node is VSITEMID_NIL so break
                    if ((pVar is int && (int)pVar == unchecked((int)VSITEMID_NIL)) |
                        (pVar is uint && (uint)pVar == VSITEMID_NIL))
                    {
                        break;
                    }

                    curSiblingItemId = Convert.ToUInt32(pVar);
                    ParentNode = ProcessHierarchyNodeRecursively(hierarchy, curSiblingItemId, recursionLevel, hierIsSolution,Node,HarvestIcons,visibleNodesOnly);
                    // Removes the indent the child added for itself.
                    _traceIndent -= 2;

                    // Cleared so that a property call that returns no value leaves null and the
                    // while test ends the loop.
                    pVar = null;

                    // Uses the same visible or all choice as the first-child request, so a chain
                    // never mixes the two kinds of property.
                    hr = hierarchy.GetProperty(curSiblingItemId,  (((visibleNodesOnly != true) && ((hierIsSolution != true) || (recursionLevel != 1))) ? (int)__VSHPROPID.VSHPROPID_NextSibling : (int)__VSHPROPID.VSHPROPID_NextVisibleSibling), out pVar);

                    // if the call succedded and the property was not found, preTest in the while statement will terminate
                    if (VSConstants.S_OK == hr)
                    {
                        // if the call succedded preTest while statement
                        curSiblingItemId = GetItemId(pVar);
                        // Returns to the while test, which stops on a null value or on the NIL
                        // marker.
                        continue;
                    }

                    // Or handle the failure
                    ErrorHandler.ThrowOnFailure(hr);
                    break;
                }
            }
            return Node;
        }
        /// <summary>
        /// Converts an item ID boxed in a VARIANT to uint. A short -1 sign-extends to 0xFFFFFFFF,
        /// which is NIL, and a long keeps only its low 32 bits. Null and every other type also give
        /// NIL.
        /// </summary>
        private static uint GetItemId(object pvar)
        {
            if (pvar == null)
                return VSITEMID_NIL;
            if (pvar is int)
                return (uint)(int)pvar;
            if (pvar is uint)
                return (uint)pvar;
            if (pvar is short)
                return (uint)(short)pvar;
            if (pvar is ushort)
                return (uint)(ushort)pvar;
            if (pvar is long)
                return (uint)(long)pvar;

            return VSITEMID_NIL;
        }
        /// <summary>
        /// Returns the node that was added
        /// </summary>
        /// <param name="hierarchy">project hierarchy</param>
        /// <param name="itemId">VSITEMID of the node</param>
        private TreeNode AddNodeToTreeView(IVsHierarchy hierarchy, uint itemId,TreeNode ParentNode,bool HarvestIcons)
        {
            int hr;
            object pVar=null;
            string nodeText="";
            string canonicalName="";
            object extObject;

            TreeNode Node;
            int closeIconIndex =0;
            int openIconIndex =0;

            // Get the name of the canonical node as node.Text
            hr = hierarchy.GetProperty(itemId, (int)__VSHPROPID.VSHPROPID_Name, out pVar);

            // Get the automation object of the canonical node
            hierarchy.GetProperty(itemId, (int)__VSHPROPID.VSHPROPID_ExtObject, out extObject);

            // nodeText stays empty when the name property fails or is null.
            if ((hr == VSConstants.S_OK) && (pVar!=null)) nodeText = pVar.ToString();
            // Get the name of the canonical node
            hr = hierarchy.GetCanonicalName(itemId, out canonicalName);


            //fire Change event
            _changed(ParentNode,out Node,extObject,nodeText,canonicalName,out closeIconIndex);
            // The handler supplies both the node and an initial closed-icon index; a null node
            // means this item gets no node of its own.
            if (Node == null) Node = ParentNode;
            else
            {

                // For example, "C:\src\Form1.cs" gives ".cs" and then "cs"; a name with no
                // extension gives "_blank_".
                string fileExt=GetExtension(canonicalName);
                string imgKey="";

                if(fileExt.StartsWith("."))
                    fileExt = fileExt.Substring(1);

                if (HarvestIcons)
                {
                    hr = -1;
                    //Add Open/Closed icons to Treeview and set indexes
                    imgKey=string.Format("{0}_{1}", fileExt, NodeStates.Closed);
                    // Reuses an icon already stored for this extension and state; otherwise
                    // GetTreeNodeImageIndex extracts one, and AddImage stores it under the same
                    // key.
                    if (_treeViewImageList.Images.ContainsKey(imgKey))
                        closeIconIndex = _treeViewImageList.Images.IndexOfKey(imgKey); 
                    else
                        closeIconIndex = GetTreeNodeImageIndex(hierarchy, itemId, NodeStates.Closed, canonicalName);
                        
                    imgKey=string.Format("{0}_{1}", fileExt, NodeStates.Open);
                    if (_treeViewImageList.Images.ContainsKey(imgKey))
                        openIconIndex = _treeViewImageList.Images.IndexOfKey(imgKey); 
                    else
                        openIconIndex = GetTreeNodeImageIndex(hierarchy, itemId, NodeStates.Open, canonicalName);
                }
                else
                {
                    // Without harvesting, the handler's index is kept unless it is -1; then only
                    // icons already in the list are looked up, and a missing key leaves -1.
                    if (closeIconIndex == -1)
                    {
                        if (_trace == true)
                            _TraceStreamWriter.WriteLine(new string(' ', this._traceIndent) + nodeText + " [" + canonicalName + "]");
                        // Same key form as in the harvesting branch, so icons stored during an
                        // earlier harvesting load are found here.
                        imgKey=string.Format("{0}_{1}", fileExt, NodeStates.Closed);
                        if (_treeViewImageList.Images.ContainsKey(imgKey))
                            closeIconIndex = _treeViewImageList.Images.IndexOfKey(imgKey);

                        if (_trace == true)
                        {
                            _TraceStreamWriter.WriteLine(string.Format("Closed Key ={0}. ImageIndex ={1}", imgKey, closeIconIndex));
                        }
                        imgKey=string.Format("{0}_{1}", fileExt, NodeStates.Open);
                        if (_treeViewImageList.Images.ContainsKey(imgKey))
                            openIconIndex = _treeViewImageList.Images.IndexOfKey(imgKey);

                        if (_trace == true)
                            _TraceStreamWriter.WriteLine(string.Format("Open Key={0}. ImageIndex={1}", imgKey, openIconIndex));

                    }
                }

                // The closed-state index is used for both the normal and the selected image.
                Node.ImageIndex = closeIconIndex;
                Node.SelectedImageIndex = Node.ImageIndex;

            }
            return Node;
        }

        /// <summary>
        /// Calls IServiceProvider.QueryService
        /// to get the requested service
        /// </summary>
        /// <param name="serviceProvider">An instance of a
        /// DTE2 object that implements the
        /// IServiceProvider interface</param>
        /// <param name="serviceType">The System.Type of the 
        /// service that we want to raise</param>
        /// <param name="interfaceType">The System.Type of the
        /// interface that we expect this service to 
        /// implement</param>
        /// <returns>An instance of an object that implements
        /// the requested interface</returns>
        private object GetService(Microsoft.VisualStudio.OLE.Interop.IServiceProvider serviceProvider, System.Type serviceType, System.Type interfaceType)
        {
            object service = null;
            IntPtr pointer = IntPtr.Zero;
            int hr = 0;
            Guid SIDGuid = serviceType.GUID;
            Guid IIDGuid = interfaceType.GUID;

            hr = serviceProvider.QueryService(ref SIDGuid, ref IIDGuid, out pointer);

            if (hr != VSConstants.S_OK)
            {
                Marshal.ThrowExceptionForHR(hr);
            }
            else if (!pointer.Equals(IntPtr.Zero))
            {
                service = Marshal.GetObjectForIUnknown(pointer);
                // The wrapper from GetObjectForIUnknown holds its own reference, so the one
                // returned by QueryService is released.
                Marshal.Release(pointer);
            }
            return service;
        }
        /// <summary>
        /// Get treenode icon index
        /// </summary>
        private int GetTreeNodeImageIndex(IVsHierarchy hierarchy, uint itemId, NodeStates folderState, string canonicalName)
        {
            int imageIndex = IMAGE_NONE;
            if (hierarchy != null)
            {
                if (itemId > 0 && itemId != VSITEMID_NIL)
                {
                    imageIndex = this.GetIconWithImageList(hierarchy, itemId, folderState, canonicalName);
                    if (imageIndex == IMAGE_NONE)
                    {
                        imageIndex = this.GetIconWithoutImageList(hierarchy, itemId, folderState, canonicalName);
                    }
                    if (imageIndex == IMAGE_NONE)
                    {
                        imageIndex = this.GetIconFromShell(canonicalName, folderState);
                    }
                }
            }
            return imageIndex;

        }
        /// <summary>
        /// Get the expand/collapse icons using ImageList
        /// </summary>
        private int GetIconWithImageList(IVsHierarchy hierarchy, uint itemId, NodeStates NodeState, string canonicalName)
        {
            int hr, returnValue;
            object pVar = null;
            IntPtr imageListHandle;
            object pvarIndex = null;
            int index = 0;
            IntPtr handle = IntPtr.Zero;
            returnValue = IMAGE_NONE;

            // The image list handle is always read from the root item, while the index within it
            // is read per item below.
            hr = hierarchy.GetProperty(VSITEMID_ROOT, (int)__VSHPROPID.VSHPROPID_IconImgList, out pVar);
            if (hr == VSConstants.S_OK)
            {
                // Convert.ToInt64 accepts the handle whether it is boxed as int or as long.
                imageListHandle = new System.IntPtr(Convert.ToInt64(pVar));
                // Starts at 1, which is not S_OK, so a state that matches no case skips the
                // lookup.
                hr = 1;
                switch (NodeState)
                {
                    case NodeStates.Closed:
                        hr = hierarchy.GetProperty(itemId, (int)__VSHPROPID.VSHPROPID_IconIndex, out pvarIndex);
                        break;
                    case NodeStates.Open:
                        hr = hierarchy.GetProperty(itemId, (int)__VSHPROPID.VSHPROPID_OpenFolderIconIndex, out pvarIndex);
                        break;
                }
                if (hr == VSConstants.S_OK)
                {
                    index = Convert.ToInt32(pvarIndex);
                    // ImageList_GetIcon creates a new icon that the caller owns, so AddImage is
                    // told to destroy it after copying.
                    handle = ImageList_GetIcon(imageListHandle, index, 0);
                    if (handle != IntPtr.Zero)
                    {
                        returnValue = AddImage(handle, ShouldDestroyIcon.Yes, canonicalName, NodeState);
                    }
                }
            }
            return returnValue;
        }
        /// <summary>
        /// Get the expand/collapse icons using icon handles
        /// </summary>
        private int GetIconWithoutImageList(IVsHierarchy hierarchy, uint itemId, NodeStates folderState, string canonicalName)
        {
            int hr, returnValue;
            IntPtr handle = IntPtr.Zero;
            object pVar = null;

            returnValue = IMAGE_NONE;
            // Starts at 1, which is not S_OK, so an unmatched state returns IMAGE_NONE.
            hr = 1;
            switch (folderState)
            {
                case NodeStates.Closed:
                    hr = hierarchy.GetProperty(itemId, (int)__VSHPROPID.VSHPROPID_IconHandle, out pVar);
                    break;
                case NodeStates.Open:
                    hr = hierarchy.GetProperty(itemId, (int)__VSHPROPID.VSHPROPID_OpenFolderIconHandle, out pVar);
                    break;
            }
            if (hr == VSConstants.S_OK)
            {
                handle = new System.IntPtr(Convert.ToInt64(pVar));
                if (handle != IntPtr.Zero)
                {
                    // These handles are read from hierarchy properties rather than created here,
                    // so they are not destroyed.
                    returnValue = AddImage(handle, ShouldDestroyIcon.No, canonicalName, folderState);
                }
            }
            return returnValue;
        }
        /// <summary>
        /// Get the expand/collapse icons using Shell Files
        /// </summary>
        private int GetIconFromShell(string canonicalName, NodeStates folderState)
        {
            int returnIndex;
            IntPtr hIcon = IntPtr.Zero;
            returnIndex = IMAGE_NONE;
            if (!string.IsNullOrEmpty(canonicalName))
            {
                // SHGetFileInfo creates the icon for the caller, so AddImage destroys it after
                // copying.
                hIcon = GetShellIcon(canonicalName);
                if (hIcon != IntPtr.Zero)
                {
                    returnIndex = AddImage(hIcon, ShouldDestroyIcon.Yes, canonicalName, folderState);
                }
            }
            return returnIndex;

        }


        /// <summary>
        /// Never returns null or empty: a null or extensionless name gives "_blank_". Otherwise the
        /// result keeps its leading dot, as in ".cs".
        /// </summary>
        private string GetExtension(string Name)
        {
            string FileExt = "_blank_";

            if (Name == null) Name ="";
            
            FileExt =System.IO.Path.GetExtension(Name);
            
            if (FileExt == null)
                FileExt = "";
            if(FileExt=="")
                FileExt = "_blank_";

            return FileExt;
        }
        /// <summary>
        /// Add an icon from a handle and return the image index.
        /// </summary>
        private int AddImage(IntPtr iconHandle, ShouldDestroyIcon shouldDestroyIcon, string Path, NodeStates folderState)
        {
            int imgIndex;
            Bitmap bitmap = null;
            string fileExt=GetExtension(Path).Replace("'","");
            string imgkey=string.Format("{0}_{1}", fileExt, folderState).Replace(".","");

            imgIndex = IMAGE_NONE;

            if (iconHandle != IntPtr.Zero)
            {
                // The bitmap is built before the key check, so an icon handle marked Yes is
                // destroyed on both paths.
                bitmap = ConstructBitmap(iconHandle, shouldDestroyIcon);

                if(_treeViewImageList.Images.ContainsKey(imgkey))
                    imgIndex = _treeViewImageList.Images.IndexOfKey(imgkey); 
                else
                {
                    _treeViewImageList.Images.Add(imgkey, bitmap);
                    // Images.Add appends, so the new image sits at the last index.
                    imgIndex = _treeViewImageList.Images.Count - 1;
                }
            }
            return imgIndex;
        }
        /// <summary>
        /// Construct an image from a handle to an icon.
        /// </summary>
        private Bitmap ConstructBitmap(IntPtr iconHandle, ShouldDestroyIcon shouldDestroyIcon)
        {
            Bitmap bitmap = null;
            Icon icon;
            Graphics g;
            if (iconHandle != IntPtr.Zero)
            {
                icon = Icon.FromHandle(iconHandle);
                // Disposing an Icon made by Icon.FromHandle does not free the handle, so ownership
                // is settled separately below.
                using (icon)
                {
                    bitmap = new Bitmap(icon.Width, icon.Height, PixelFormat.Format32bppArgb);

                    using (g = Graphics.FromImage(bitmap))
                        g.DrawIcon(icon, 0, 0);
                }
                if (shouldDestroyIcon == ShouldDestroyIcon.Yes)
                    DestroyIcon(iconHandle);
            }

            return bitmap;
        }
        #region Win32 PInvokes

        /// <summary>
        /// Tells ConstructBitmap whether this class owns the icon handle and must call DestroyIcon
        /// once the bitmap is drawn.
        /// </summary>
        enum ShouldDestroyIcon
        {
            No = 0,
            Yes = 1
        }

        /// <summary>
        /// Together these flags ask SHGetFileInfo to return a small icon handle in hIcon.
        /// </summary>
        private const uint SHGFI_ICON = 0x100;
        private const uint SHGFI_SMALLICON = 0x1;

        [DllImport("shell32.dll", EntryPoint = "SHGetFileInfoW", ExactSpelling = true, CharSet = CharSet.Unicode)]
        static extern IntPtr SHGetFileInfo(
             string pszPath,
             uint dwFileAttributes,
             ref SHFILEINFO psfi,
             uint cbSizeFileInfo,
             uint uFlags);

        [DllImport("comctl32.dll", EntryPoint = "ImageList_GetIcon")]
        static extern IntPtr ImageList_GetIcon(IntPtr imageListHandle, int iconIndex, int flags);
        [System.Runtime.InteropServices.DllImport("user32.dll")]
        static extern bool DestroyIcon(IntPtr hIcon);

        /// <summary>
        /// Filled in by SHGetFileInfo; only hIcon is read, and its size, from Marshal.SizeOf, is
        /// passed as cbSizeFileInfo.
        /// </summary>
        struct SHFILEINFO
        {
            public IntPtr hIcon;
            public IntPtr iIcon;
            public uint dwAttributes;

            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260)]
            public string szDisplayName;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 80)]
            public string szTypeName;

        };

        /// <summary>
        /// SHGetFileInfo's return value is not checked; success is judged only by a non-zero hIcon,
        /// and IntPtr.Zero is returned otherwise.
        /// </summary>
        private IntPtr GetShellIcon(string fullFileName)
        {
            IntPtr hIcon = IntPtr.Zero;

            if (!string.IsNullOrEmpty(fullFileName))
            {
                SHFILEINFO fileInfo = new SHFILEINFO();

                uint flags = SHGFI_ICON | SHGFI_SMALLICON;

                uint cbSizeFileInfo = (uint)Marshal.SizeOf(fileInfo);
                SHGetFileInfo(fullFileName, 0, ref fileInfo, cbSizeFileInfo, flags);

                if (fileInfo.hIcon != IntPtr.Zero)
                {
                    hIcon = fileInfo.hIcon;
                }
            }
            return hIcon;
        }

        #endregion
    }
}
