/*
 * Walks a Visual Studio solution through IVsHierarchy, starting from the solution service obtained
 * from the DTE object. It raises Changed once per item so the subscriber can create its own tree
 * node, and it enters nested hierarchies such as projects at their root item instead of adding the
 * nesting item itself. For each new node with an empty ImageFilename, it builds a key from the
 * item's extension and state ("cs_Closed", "cs_Open"). It then either reads an image path from the
 * caller's SortedList or, when harvesting icons, extracts an icon from one of three sources, saves
 * it as a file and adds it to that list. When tracing is on, indented lines go to a temporary log
 * file that LoadSolution creates at the start of each run. A handler must be attached to Changed
 * before LoadSolution runs, because AddNodeToTreeView invokes the event directly.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Runtime.InteropServices;
using EnvDTE80;
using Microsoft.VisualStudio;
using Microsoft.VisualStudio.OLE.Interop;
using Microsoft.VisualStudio.Shell.Interop;


namespace BelveNex.SolutionEnumerator
{
    #region "Public Class"
    /// <summary>
    /// Holds the DTE object, the shared image list mapping keys of the form "extension_State" to
    /// image file paths, the folder where new images are written, and the trace switch.
    /// </summary>
    public class EnumerateSolution
    {

        #region "Constructors"

        //-------------------------------------------------------
        // Constructor
        //-------------------------------------------------------
        public EnumerateSolution(DTE2 dte, SortedList ImageList, string imageListPath, bool trace)
        {
            _DTE = dte;
            _imageListPath = imageListPath;
            // Only the reference is stored, so keys that AddImage adds appear in the caller's own
            // SortedList and carry over to later calls.
            _imageList = ImageList;
            _trace = trace;
        }

        #endregion

        #region "Private Methods"
 
        //-------------------------------------------------------
        // Function to get a temporary file
        //-------------------------------------------------------
        private  string GetTempFile(string fileExtension)
        {
            // Reserves a unique empty file in the user's temp folder, for example "<temp>\<new
            // guid>.log" for the extension "log".
            string tmpRoot = Path.GetTempPath();
            string result = string.Empty;

            // Loops until File.Create succeeds; a name that already exists or fails to create is
            // dropped and a new GUID is tried, with no retry limit.
            while (true)
            {
                // Generate the file name
                result = string.Format("{0}.{1}", Guid.NewGuid().ToString(), fileExtension);
                result = Path.Combine(tmpRoot, result);

                // Check if it doesn't exist yet
                if (!File.Exists(result))
                {
                    try
                    {
                        // Create and close the file
                        var s = File.Create(result);
                        // Closing at once leaves an empty file whose name is now taken, so
                        // LogTrace can reopen it in append mode.
                        s.Close();
                        break;
                    }
                    catch (Exception)
                    {
                        // Just try next time
                        continue;
                    }
                }
            }
            return result;
        }
 
        //-------------------------------------------------------
        // Write message to trace file
        //-------------------------------------------------------
        private void LogTrace(string message)
        {
            // Each message opens the log for append and closes it again, so every line is on disk
            // before the next step; with an indent of 3 the message "x" is written as "   [x]".
            if (_trace)
            {
                _TraceStreamWriter = new StreamWriter(_logFilename, true);
                _TraceStreamWriter.WriteLine(string.Format("{0}[{1}]", new string(' ', _traceIndent), message));
                _TraceStreamWriter.Close();
            }
        }

        #endregion

        #region "Public Events"

        /// <summary>
        /// The handler gets the parent node (null for top-level items), the item's automation
        /// object from VSHPROPID_ExtObject and its VSHPROPID_Name text, and returns its node
        /// through Node; returning null makes this item's children attach to ParentNode.
        /// </summary>
        public delegate void NodeAdded(BelveNex.Controls.TreeNode ParentNode, out BelveNex.Controls.TreeNode Node, object Item, string Name);

        /// <summary>
        /// Raised once for every hierarchy item that is not itself an entry point to a nested
        /// hierarchy.
        /// </summary>
        public event NodeAdded Changed;

        #endregion

        #region "Public Method"

        //-------------------------------------------------------
        // Enumerate through the solution to view all files
        //-------------------------------------------------------
        public void LoadSolution(bool LoadIcons, bool visibleNodesOnly)
        {
            // Resets the trace indent so that every run's log starts at the same depth.
            _traceIndent = 1;
            // Create the log file
            if (_trace) _logFilename = GetTempFile("log");

            // Now go through the files

            try
            { 
                // The DTE object is queried as an OLE service provider, because the solution
                // service is reached through QueryService and not through DTE members.
                Microsoft.VisualStudio.OLE.Interop.IServiceProvider serviceProvider = (Microsoft.VisualStudio.OLE.Interop.IServiceProvider)_DTE;
                // The object returned for SVsSolution/IVsSolution is used directly as the root
                // hierarchy of the walk.
                IVsHierarchy solutionHierarchy = (IVsHierarchy)GetService(serviceProvider, typeof(SVsSolution), typeof(IVsSolution));
                // Top-level items are reported with a null parent node.
                ProcessHierarchy(solutionHierarchy, null, LoadIcons, visibleNodesOnly);
            }
            catch (Exception ex)
            {
                // Any exception from the walk is shown to the user and not rethrown, so the caller
                // gets no failure signal and keeps whatever nodes were already added.
                System.Windows.Forms.MessageBox.Show(ex.ToString());
            }

        }
        #endregion

        #region "Private Methods"

        //-------------------------------------------------------
        // Start processing a hierarchy from its root
        //-------------------------------------------------------
        private void ProcessHierarchy(IVsHierarchy hierarchy, BelveNex.Controls.TreeNode Parent, bool HarvestIcons, bool visibleNodesOnly)
        {
            // Every hierarchy, the solution or a nested project, starts at its root item with
            // recursionLevel 0 and hierIsSolution set to true.
            ProcessHierarchyNodeRecursively(hierarchy, VSITEMID_ROOT, 0, true, Parent, HarvestIcons, visibleNodesOnly);
        }
        //-------------------------------------------------------
        // This is the recursive function that uses IVsHierarchy
        //-------------------------------------------------------
        private BelveNex.Controls.TreeNode ProcessHierarchyNodeRecursively(IVsHierarchy hierarchy, uint itemId,
            int recursionLevel, bool hierIsSolution, BelveNex.Controls.TreeNode ParentNode, bool HarvestIcons, bool visibleNodesOnly)
        {
            int hr;
            IntPtr nestedHierarchyObj = IntPtr.Zero;
            uint nestedItemId;
            object pVar = null;
            uint nextItemId;
            Guid hierGuid;
            IVsHierarchy nestedHierarchy;
            BelveNex.Controls.TreeNode NewParentNode = null;
            hr = hierarchy.GetProperty(itemId, (int)__VSHPROPID.VSHPROPID_TypeGuid, out pVar);

            // Asks whether this item is really the entry point of another hierarchy, which is how
            // projects appear inside the solution hierarchy.
            hierGuid = typeof(IVsHierarchy).GUID;
            hr = hierarchy.GetNestedHierarchy(itemId, ref hierGuid, out nestedHierarchyObj, out nestedItemId);

            // If there's a nested hierarchy, recurse into that. Otherwise, add this
            // item to the tree view and recurse into any children.
            if (hr == VSConstants.S_OK && nestedHierarchyObj != IntPtr.Zero && nestedItemId == VSITEMID_ROOT)
            {
                // Followed only when the nested hierarchy begins at its root. The pointer from
                // GetNestedHierarchy carries a COM reference, which is released once the runtime
                // wrapper has been made. The nested root is processed under the same ParentNode,
                // and this branch returns null.
                nestedHierarchy = Marshal.GetObjectForIUnknown(nestedHierarchyObj) as IVsHierarchy;
                Marshal.Release(nestedHierarchyObj);
                if (nestedHierarchy != null)
                {
                    ProcessHierarchy(nestedHierarchy, ParentNode, HarvestIcons, visibleNodesOnly);
                }
            }

            else
            {
                // Widens the trace indent for this level; the caller narrows it again after each
                // child returns.
                _traceIndent = _traceIndent + 2;
                // The root item of a hierarchy becomes level 1. So with visibleNodesOnly false,
                // the root's direct children are still taken from the visible-child chain, while
                // items at level 2 and deeper list all their children, hidden ones included.
                recursionLevel++;
                // The node created here becomes the parent of every child visited below.
                NewParentNode = AddNodeToTreeView(hierarchy, itemId, ParentNode, HarvestIcons);

                // Now, visit all the children.
                hr = hierarchy.GetProperty(
                    itemId,
                    (visibleNodesOnly || (hierIsSolution && recursionLevel == 1)) ? (int)__VSHPROPID.VSHPROPID_FirstVisibleChild : (int)__VSHPROPID.VSHPROPID_FirstChild,
                    out pVar);
                // Walks the sibling chain; the item id comes back boxed, as int or uint depending
                // on the hierarchy.
                while (hr == VSConstants.S_OK && pVar != null)
                {
                    // Bail is we've hit the end of the chain
                    if ((pVar is int && (int)pVar == -1) || (pVar is uint && (uint)pVar == VSITEMID_NIL))
                        break;

                    // GetItemId turns the boxed value into an item id; int -1 and VSITEMID_NIL
                    // both mark the end of the chain.
                    nextItemId = GetItemId(pVar);
                    //recursion for child items
                    ParentNode = ProcessHierarchyNodeRecursively(hierarchy, nextItemId, recursionLevel, hierIsSolution, NewParentNode, HarvestIcons,visibleNodesOnly);
                    // Undoes the two-space indent added inside the child call.
                    _traceIndent = _traceIndent - 2;
                    // Cleared so that a failed lookup cannot leave the previous child's id in
                    // pVar.
                    pVar = null;
                    // Uses the same visible-or-all choice as the first-child lookup, so each chain
                    // is walked in one mode.
                    hr = hierarchy.GetProperty(nextItemId,
                        (visibleNodesOnly || (hierIsSolution && recursionLevel == 1)) ? (int)__VSHPROPID.VSHPROPID_NextVisibleSibling : (int)__VSHPROPID.VSHPROPID_NextSibling,
                        out pVar);
                    if (hr == VSConstants.S_OK)
                    {
                        nextItemId = GetItemId(pVar);
                    }
                    else
                    {
                        // Bail on an error
                        ErrorHandler.ThrowOnFailure(hr);
                        // ThrowOnFailure throws for failure codes, and the exception reaches
                        // LoadSolution's catch. A success code other than S_OK, such as S_FALSE,
                        // does not throw and ends the sibling walk here.
                        break;
                    }
                }
            }
            // Holds the node for this item, the ParentNode substituted when the handler gave none,
            // or null for a nested-hierarchy entry.
            return NewParentNode;
        }
        //-------------------------------------------------------
        // Extract the VSITEMID
        //-------------------------------------------------------
        private static uint GetItemId(object pvar)
        {
            // Normalizes the boxed id to uint; int -1 and short -1 both become 0xFFFFFFFF
            // (VSITEMID_NIL), long values keep only their low 32 bits, and null or any other type
            // gives VSITEMID_NIL.
            if (pvar == null) return VSITEMID_NIL;
            else if (pvar is int) return (uint)(int)pvar;
            else if (pvar is uint) return (uint)pvar;
            else if (pvar is short) return (uint)(short)pvar;
            else if (pvar is ushort) return (ushort)pvar;
            else if (pvar is long) return (uint)(long)pvar;
            else return VSITEMID_NIL;
        }
        //-------------------------------------------------------
        // Add a node to the treeview
        //-------------------------------------------------------
        private BelveNex.Controls.TreeNode AddNodeToTreeView(IVsHierarchy hierarchy, uint itemId, BelveNex.Controls.TreeNode ParentNode, bool HarvestIcons)
        {
            int hr;
            object Name = null;
            string fullPath = "";
            BelveNex.Controls.TreeNode ThisNode = null;
            string imagePathExpanded = "";
            string imagePath = "";

            try
            {
                // The name is passed to the handler as text only when the lookup returns S_OK and
                // a value; otherwise an empty string is passed.
                hr = hierarchy.GetProperty(itemId, (int)__VSHPROPID.VSHPROPID_Name, out Name);
                object extObject;
                // The automation object is handed to the handler as the Item argument, and the
                // result of this lookup is not checked.
                hierarchy.GetProperty(itemId, (int)__VSHPROPID.VSHPROPID_ExtObject, out extObject);
                if (hr == VSConstants.S_OK && Name != null) fullPath = Name.ToString();

                string canonicalName;
                // The canonical name is used both as the source of the extension and as the path
                // given to the shell icon lookup.
                hr = hierarchy.GetCanonicalName(itemId, out canonicalName);
                if (canonicalName == null)
                {
                    // A missing canonical name becomes "", which GetExtension maps to "_blank_".
                    canonicalName = "";
                }

                //Callback to let the caller know

                Changed(ParentNode, out ThisNode, extObject, fullPath);
                //store the image path in the node

                if (ThisNode == null) ThisNode = ParentNode;
                else if (ThisNode.ImageFilename == "")
                    {
                        //get extension of the node
                        string Extn = GetExtension(canonicalName);
                        // Reached only when the handler returned a node whose ImageFilename is
                        // empty. A null node is replaced by ParentNode and returned without image
                        // work, and a node that already has an image is left unchanged. Keys are
                        // the extension plus the state name, e.g. "config_Closed".
                        string key="";
                       
                        // When harvesting, images cached for this key are reused; otherwise one is
                        // extracted, which can write a new file and add the key to the shared
                        // list.
                        if (HarvestIcons)
                        {
                            hr = -1; //Not otherwise set for files
                            //update image path for closed state
                            key = Extn + "_" + NodeStates.Closed;
                            //image already in the collection
                            if (_imageList.ContainsKey(key))
                            {
                                LogTrace(string.Format("AddNodeToTreeView: Check if closed image already in the list for key = {0}", key));
                                // GetByIndex on the key's index returns the stored image path.
                                imagePath = _imageList.GetByIndex(_imageList.IndexOfKey(key)).ToString();
                            }
                            else //try and obtain the image
                            {
                                LogTrace("AddNodeToTreeView: call GetTreeNodeImagePath for closed state");
                                // Tries the project image list, then the item's own icon handle,
                                // then the shell icon, for the closed state.
                                imagePath = GetTreeNodeImagePath(hierarchy, itemId, NodeStates.Closed, canonicalName);
                            }
                            //update image path for open state
                            key = Extn + "_" + NodeStates.Open;
                            //image already in the collection
                            if (_imageList.ContainsKey(key))
                            {
                                LogTrace(string.Format("AddNodeToTreeView: Check if open image already in the list for key = {0}", key));
                                imagePathExpanded = _imageList.GetByIndex(_imageList.IndexOfKey(key)).ToString();
                            }
                            else //try and obtain the image
                            {
                                LogTrace("AddNodeToTreeView: call GetTreeNodeImagePath for open state");
                                // For the open state the icon index or handle comes from the
                                // open-folder properties; a new image is still added to the shared
                                // list under its "_Open" key.
                                imagePathExpanded = GetTreeNodeImagePath(hierarchy, itemId, NodeStates.Open, canonicalName);
                            }

                        }
                        else  //If we are not harvesting icons, then just get the extension
                        {
                            //Save extension of node to display in grid
                            if (imagePath == "")
                            {

                              
                                // Without harvesting, only images already in the list are used; a
                                // missing key leaves the path empty.
                                LogTrace(string.Format("AddNodeToTreeView: Name = {0} CanonicalName = {1}", fullPath, canonicalName));
                                key = Extn + "_" + NodeStates.Closed;
                                if (_imageList.ContainsKey(key)) imagePath = _imageList.GetByIndex(_imageList.IndexOfKey(key)).ToString();
                                LogTrace(string.Format("Closed Key = {0}. ImagePath = {1}", key, imagePath));

                                key = Extn + "_" + NodeStates.Open;
                                if (_imageList.ContainsKey(key)) imagePathExpanded = _imageList.GetByIndex(_imageList.IndexOfKey(key)).ToString();
                                LogTrace(string.Format("Open Key = {0}. ImagePath = {1}", key, imagePathExpanded));
                            }

                        }
                        // Only the closed-state path is stored on the node; the open-state path is
                        // computed but not kept.
                        ThisNode.ImageFilename = imagePath;

                    }
                // The returned node becomes the parent for this item's children.
                return ThisNode;
            }
            catch (Exception ex)
            {
                // On an exception the error is shown and null is returned, so this item's children
                // are reported with a null parent, the same as top-level items.
                System.Windows.Forms.MessageBox.Show(ex.ToString());
                return null;
            }
        }
        //-------------------------------------------------------
        // Get a service from dte
        //-------------------------------------------------------
        private object GetService(Microsoft.VisualStudio.OLE.Interop.IServiceProvider serviceProvider, Type serviceType, Type interfaceType)
        {
            // Returns null when QueryService succeeds but gives no pointer.
            object service = null;
            IntPtr servicePtr;
            int hr = 0;
            Guid sid = serviceType.GUID;
            Guid riid = interfaceType.GUID;
            // The GUIDs attached to the service type and the interface type identify the service
            // and the requested interface.
            hr = serviceProvider.QueryService(ref sid, ref riid, out servicePtr);
            if (hr != VSConstants.S_OK)
            {
                // ThrowExceptionForHR throws only for failure codes; a success code such as
                // S_FALSE falls through and the method returns null.
                Marshal.ThrowExceptionForHR(hr);
            }
            else if (servicePtr != IntPtr.Zero)
            {
                service = Marshal.GetObjectForIUnknown(servicePtr);
                // Releases the reference QueryService added, once the runtime wrapper holds its
                // own.
                Marshal.Release(servicePtr);
            }
            return service;
        }
        //-------------------------------------------------------
        // Based on state and imagelist, derive the path of the image to use in the node
        //-------------------------------------------------------
        private string GetTreeNodeImagePath(IVsHierarchy hierarchy, uint itemId, NodeStates folderState, string canonicalName)
        {
            // Sources are tried in order and the first non-empty path wins; "" means no image was
            // found.
            string imagePath = "";

            if (hierarchy != null)
            {
                // Item id 0 and VSITEMID_NIL are skipped, while VSITEMID_ROOT (0xFFFFFFFE) is
                // allowed through.
                if (itemId > 0 && itemId != VSITEMID_NIL)
                {
                    // Try to get icons with the ImageList of the project first
                    imagePath = GetIconWithImageList(hierarchy, itemId, folderState, canonicalName);

                    if (imagePath == "")
                    {
                        // Otherwise, try to extract the bitmap without the ImageList
                        imagePath = GetIconWithoutImageList(hierarchy, itemId, folderState, canonicalName);
                    }

                    if (imagePath == "")
                    {
                        // Otherwise, try to obtain the bitmap from the shell
                        imagePath = GetIconFromShell(canonicalName, folderState);
                    }
                }
            }
            return imagePath;
        }
        //-------------------------------------------------------
        // Try and get an icon by using the project imagelist, from this obtain a bitmap version which can be added to the grid imagelist
        //-------------------------------------------------------
        private string GetIconWithImageList(IVsHierarchy hierarchy, uint itemId, NodeStates NodeState, string canonicalName)
        {
          
            string ImagePath = "";
            int hr;
            object imageListValue = null;
            IntPtr imageListHandle = new IntPtr();
            object iconIndexValue = null;
            int iconIndex = 0; // The index of the icon in the ImageList of the hierarchy
            IntPtr hIcon = IntPtr.Zero; // The output icon

            // Get the ImageList of the specified hierarchy
            hr = hierarchy.GetProperty(VSITEMID_ROOT, (int)__VSHPROPID.VSHPROPID_IconImgList, out imageListValue);

            if (hr == VSConstants.S_OK)
            {
                if (imageListValue != null)
                {
                    // The handle comes back as a number and is widened through Int64 so it fits a
                    // 64-bit pointer.
                    imageListHandle = new IntPtr(Convert.ToInt64(imageListValue));

                    // Get the index of the icon for the requested state of the specified hierarchy
                    hr = VSConstants.S_FALSE;
                    // hr starts as S_FALSE, so a state other than Closed or Open gets no index and
                    // no image.
                    switch (NodeState)
                    {
                        case NodeStates.Closed:
                            hr = hierarchy.GetProperty(itemId, (int)__VSHPROPID.VSHPROPID_IconIndex, out iconIndexValue);
                            break;
                        case NodeStates.Open:
                            hr = hierarchy.GetProperty(itemId, (int)__VSHPROPID.VSHPROPID_OpenFolderIconIndex, out iconIndexValue);
                            break;
                    }

                    if (hr == VSConstants.S_OK)
                    {
                        iconIndex = Convert.ToInt32(iconIndexValue);
                        // ImageList_GetIcon creates a new icon that the caller owns, which is why
                        // AddImage is told to destroy it.
                        hIcon = ImageList_GetIcon(imageListHandle, iconIndex, 0); // ILD_NORMAL

                        if (hIcon != IntPtr.Zero)
                        {
                            LogTrace("GetIconWithImageList: Call AddImage");
                            ImagePath = AddImage(hIcon, ShouldDestroyIcon.Yes,canonicalName, NodeState);
                        }
                    }
                }
            }
            return ImagePath;
        }
        //-------------------------------------------------------
        // Try and get an icon  not  using the project imagelist, from this obtain a bitmap version which can be added to the grid imagelist
        //-------------------------------------------------------
        private string GetIconWithoutImageList(IVsHierarchy hierarchy, uint itemId, NodeStates folderState, string canonicalName)
        {
            string ImagePath = "";
            int hr;
            IntPtr hIcon = IntPtr.Zero;
            object vsProperty = null;

            // Get the icon handle for the specified hierarchy in the specified state
            hr = VSConstants.S_FALSE;
            switch (folderState)
            {
                case NodeStates.Closed:
                    hr = hierarchy.GetProperty(itemId, (int)__VSHPROPID.VSHPROPID_IconHandle, out vsProperty);
                    break;
                case NodeStates.Open:
                    hr = hierarchy.GetProperty(itemId, (int)__VSHPROPID.VSHPROPID_OpenFolderIconHandle, out vsProperty);
                    break;
            }

            if (hr == VSConstants.S_OK)
            {
                // This handle belongs to the hierarchy, so AddImage is told not to destroy it.
                hIcon = new IntPtr(Convert.ToInt64(vsProperty));
                if (hIcon != IntPtr.Zero)
                {
                    LogTrace("GetIconWithoutImageList: Call AddImage");
                    ImagePath = AddImage(hIcon, ShouldDestroyIcon.No, canonicalName, folderState);
                }
            }
            return ImagePath;
        }

        //-------------------------------------------------------
        // Get an icon from the windows shell; these are not the same as those used in VS
        //-------------------------------------------------------
        private  string GetIconFromShell(string canonicalName, NodeStates folderState)
        {
            string ImagePath = "";
            IntPtr hIcon = IntPtr.Zero;

            // Without a canonical name there is nothing to ask the shell about, and "" is
            // returned.
            if (!string.IsNullOrEmpty(canonicalName))
            {
                hIcon = GetShellIcon(canonicalName);

                if (hIcon != IntPtr.Zero)
                {
                    LogTrace("GetIconFromShell: Call AddImage");
                    // The icon from SHGetFileInfo belongs to the caller and is destroyed after it
                    // has been copied into a bitmap.
                    ImagePath = AddImage(hIcon, ShouldDestroyIcon.Yes,canonicalName, folderState);
                }
            }
            return ImagePath;
        }
        //-------------------------------------------------------
        // Get the extension to use to work out what image to display in grid and how to display it
        //-------------------------------------------------------
        private string GetExtension(string Name)
        {

            // A null name returns "", while a name without a usable extension returns "_blank_".
            string Extension = "";
            try
            {
                if (Name == null) Extension = "";
                else
                {
                    LogTrace(string.Format("Get Extension for {0}", Name));
                    // A dot counts only when it comes after the last slash or backslash;
                    // "C:\src\app.config" gives "config", while "C:\my.dir\README" and "file."
                    // both give "_blank_".
                    int pos = Name.LastIndexOf(".");
                    if (pos > Name.LastIndexOfAny(new char[] { '\\', '/' }))
                    {
                        Extension = Name.Substring(pos + 1);
                    }
                    if (Extension == "")
                    {
                        Extension = "_blank_";
                    }
                }
            }
            catch (Exception ex)
            {
                // On error the message is shown, and whatever extension was set so far is
                // returned.
                System.Windows.Forms.MessageBox.Show(string.Format("Error={0}", ex.ToString()));
            }
            LogTrace(string.Format("Get Extension Return {0}", Extension));
            return Extension;
        }

        //-------------------------------------------------------
        // Create an image from an icon and add it to the image collection. This cannot be done in GetTreeNodeImagePath as it uses the icon handle
        // and therefore cannot add it to the imagelist for the treeview at this time
        //-------------------------------------------------------
        private string AddImage(IntPtr iconHandle, ShouldDestroyIcon shouldDestroyIcon, string Path, NodeStates folderState)
        {
            string ImagePath = ""; //Return value
            string Stage = "01";
            Bitmap bmp = null;
           
            try
            {
          
                // A null path becomes "_blank_", which has no dot and so produces an empty
                // extension.
                if (Path == null){Path = "_blank_";}
                LogTrace(string.Format("AddImage: Path = {0}", Path));
                 
                string extension = "";
                // Only paths containing a dot go through GetExtension; "C:\src\app.config" with
                // Closed gives the key "config_Closed".
                if (Path.LastIndexOf(".") >= 0)
                {
                    extension = GetExtension(Path).Replace("'", "");
                }
                LogTrace(string.Format("AddImage: Path = {0}", extension));
                // Apostrophes and dots are removed because the key is also used as the file name
                // of the saved image.
                string key = String.Format("{0}_{1}", extension, folderState).Replace(".","");
                //If an icon is passed, create a bitmap and add to the treeview image collection
                if (iconHandle != IntPtr.Zero)
                {
                    Stage = "ConstructBitmap";
                    // The bitmap is built before the cache check, so an icon marked for
                    // destruction is destroyed even when the key already exists.
                    bmp = ConstructBitmap(iconHandle, shouldDestroyIcon);

                    // An existing key returns the stored path, and the new bitmap is discarded.
                    if (_imageList.ContainsKey(key))
                    {
                        Stage = " Get image from imagelist";
                        ImagePath = _imageList.GetByIndex(_imageList.IndexOfKey(key)).ToString();
                    }
                    else
                    {
                        // New images are named after their key, e.g. "<image
                        // folder>\config_Closed.gif".
                        string filename = System.IO.Path.Combine(_imageListPath, key + ".gif");
                        LogTrace(string.Format("AddImage: Filename = {0}", filename));
                        //Save the image in the resources that will be overwritten when VSX is installed
                        if (!File.Exists(filename))
                        {
                            LogTrace(string.Format("AddImage: Save image file = {0}", filename));
                            bmp.Save( filename);
                            LogTrace(string.Format("AddImage: Add file to imagelist with key = {0}", key));
                            _imageList.Add(key, filename);
                        }
                        ImagePath = filename;
                    }
                }
            }
            catch (Exception ex)
            {
                // Errors are only traced; "" is returned, so GetTreeNodeImagePath moves on to the
                // next source.
                LogTrace(string.Format("Stage={0}. Error={1}", Stage, ex.ToString()));
            }
            // The bitmap is released whether or not it was saved.
            if (bmp != null) bmp.Dispose();
            return ImagePath;

        }

        //-------------------------------------------------------
        // Convert an icon to a bitmap
        //-------------------------------------------------------
        private  Bitmap ConstructBitmap(IntPtr iconHandle, ShouldDestroyIcon shouldDestroyIcon)
        {
            Bitmap bitmap = null;

            if (iconHandle != IntPtr.Zero)
            {

                // The Icon wrapper does not own the handle, so disposing it leaves the native icon
                // alive; DestroyIcon is called separately below.
                using (var icon = Icon.FromHandle(iconHandle))
                {
                    try
                    {
                        // 32-bit bitmap
                        bitmap = new Bitmap(icon.Width, icon.Height, PixelFormat.Format32bppArgb);
                        Graphics gfx;
                        using (gfx = Graphics.FromImage(bitmap)) gfx.DrawIcon(icon, 0, 0);
                    }
                    catch (Exception ex)
                    {
                      System.Windows.Forms.MessageBox.Show(string.Format("Stage={0}. Error={1}", "Create bitmap", ex.ToString()));
                    }
                    // The handle is destroyed only after drawing, and only when the caller owns
                    // it.
                    if (shouldDestroyIcon == ShouldDestroyIcon.Yes) DestroyIcon(iconHandle);
                }
            }
            return bitmap;
        }


        //-------------------------------------------------------
        // Get a shell icon
        //-------------------------------------------------------
        private IntPtr GetShellIcon(string fullFileName)
        {
            IntPtr hIcon = IntPtr.Zero;

            if (!string.IsNullOrEmpty(fullFileName))
            {
                SHFILEINFO shInfo = new SHFILEINFO(); // Struct that is to receive the required file information. No need to initialize its fields.
                // The size passed to the shell is the marshaled size of the struct.
                uint cbSizeFileInfo = (uint)Marshal.SizeOf(shInfo);

                SHGetFileInfo(fullFileName, 0, ref shInfo, cbSizeFileInfo, 0x101); // SHGFI_ICON | SHGFI_SMALLICON
                // A failed lookup leaves hIcon at zero, which callers treat as no icon.
                if (shInfo.hIcon != IntPtr.Zero)
                {
                    hIcon = shInfo.hIcon;
                }
            }
            return hIcon;
        }

        #endregion

        #region "Private Members"

        /// <summary>
        /// Trace output is written only when the constructor turned this on.
        /// </summary>
        private bool _trace = false;
        /// <summary>
        /// Set by LoadSolution when tracing is on; LogTrace appends to this file.
        /// </summary>
        private  string _logFilename = "";
        private  DTE2 _DTE;
        private  int _traceIndent; //Used to manage indent of messages to the trace file
        private  StreamWriter _TraceStreamWriter;
        /// <summary>
        /// Maps keys such as "cs_Closed" to image file paths; it is shared with the caller and
        /// grows as new images are saved.
        /// </summary>
        private SortedList _imageList;
        /// <summary>
        /// Folder where AddImage writes new images as "&lt;key&gt;.gif".
        /// </summary>
        private string _imageListPath;

        #endregion

        #region “Declarations”

        //-------------------------------------------------------
        // Declarations
        //-------------------------------------------------------

 

        //-------------------------------------------------------
        // Enums
        //-------------------------------------------------------
        private enum NodeStates
        {
            /// <summary>
            /// The names "Open" and "Closed" become part of the image keys, both in the lookups and
            /// in the saved file names.
            /// </summary>
            Open = 1,
            Closed,
        }
        /// <summary>
        /// Tells ConstructBitmap whether the icon handle belongs to this code and must be destroyed
        /// after copying.
        /// </summary>
        private enum ShouldDestroyIcon
        {
            No,
            Yes
        }


        //-------------------------------------------------------
        // SHFileInfo structure.
        //-------------------------------------------------------
        private struct SHFILEINFO
        {
            /// <summary>
            /// Field order and the fixed string sizes must match the native SHFILEINFOW layout,
            /// because the struct is filled by reference.
            /// </summary>
            internal IntPtr hIcon;
            internal IntPtr iIcon;
            internal uint dwAttributes;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = MAX_PATH)]
            internal string szDisplayName;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 80)]
            internal string szTypeName;
        }


        //-------------------------------------------------------
        // Constants
        //-------------------------------------------------------
        private const int MAX_PATH = 260;
        private const int IMAGE_NONE = -1;
        /// <summary>
        /// Marks the end of a sibling chain or an invalid item id.
        /// </summary>
        private const uint VSITEMID_NIL = 0xFFFFFFFF;
        /// <summary>
        /// Addresses the top item of a hierarchy, used both for the walk and for the project image
        /// list.
        /// </summary>
        private const uint VSITEMID_ROOT = 0xFFFFFFFE;

        #endregion

        #region "Windows API Functions for images"

        /// <summary>
        /// The Unicode entry point is bound explicitly; the return value is ignored, and the
        /// struct's hIcon is checked instead.
        /// </summary>
        [DllImport("shell32.dll", EntryPoint = "SHGetFileInfoW", ExactSpelling = true, CharSet = CharSet.Unicode)]
        private static extern IntPtr SHGetFileInfo(
            string pszPath, // Path to file
            uint dwFileAttributes, // File attributes
            ref SHFILEINFO psfi, // Struct that is to receive the required file information
            uint cbSizeFileInfo, // Size of the desired struct
            uint uFlags); // Flags

        /// <summary>
        /// Creates a new icon from the given image list index; the caller destroys it.
        /// </summary>
        [DllImport("comctl32.dll", EntryPoint = "ImageList_GetIcon")]
        private static extern IntPtr ImageList_GetIcon(IntPtr imageListHandle, int iconIndex, int flags);

        /// <summary>
        /// Frees icon handles owned by this code after they have been copied into a bitmap.
        /// </summary>
        [DllImport("user32")]
        private static extern bool DestroyIcon(IntPtr hIcon);

        #endregion
    }
    #endregion

}
