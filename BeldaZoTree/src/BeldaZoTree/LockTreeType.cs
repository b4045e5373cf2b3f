namespace BeldaZoTree
{
    /// <summary>
    /// The BeldaZoData list that a BeldaZoTreeCtrl edits.
    /// </summary>
    public enum LockTreeType
    {
        BlockedList,
        WhiteList,
        PornList,
        ProgramsList,
        CallsBlockedList
    }

    public delegate void delegate_TreeNodeChanged();
    public delegate void delegate_TreeDataChanged();

    /// <summary>
    /// Orders tree nodes by their text.
    /// </summary>
    public class TreeNodeSorter : System.Collections.IComparer
    {
        public int Compare(object x, object y)
        {
            return string.Compare(((System.Windows.Forms.TreeNode)x).Text, ((System.Windows.Forms.TreeNode)y).Text);
        }
    }

    /// <summary>
    /// The flags that wininet's InternetGetConnectedState returns.
    /// </summary>
    [System.Flags]
    public enum InternetConnectionState : int
    {
        INTERNET_CONNECTION_MODEM = 0x1,
        INTERNET_CONNECTION_LAN = 0x2,
        INTERNET_CONNECTION_PROXY = 0x4,
        INTERNET_RAS_INSTALLED = 0x10,
        INTERNET_CONNECTION_OFFLINE = 0x20,
        INTERNET_CONNECTION_CONFIGURED = 0x40
    }
}
