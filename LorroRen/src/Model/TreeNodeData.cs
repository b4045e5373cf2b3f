/*
 * Holds a tree node's status with its earlier and new text; the Serializable attribute lets
 * instances be serialized.
 */
using System;

namespace BeldaZo.Model
{
    [Serializable]
    public class TreeNodeData
    {
        public TreeNodeStatus nodeStatus;

        public string previousText;

        public string newText;

        public TreeNodeData(string prevText, bool isdefault)
        {
            // A node flagged as default gets Default status; any other node starts as NeedsPass.
            nodeStatus = isdefault ? TreeNodeStatus.Default : TreeNodeStatus.NeedsPass;

            previousText = prevText;

            // The new text starts empty, so only previousText carries content at construction.
            newText = "";
        }
    }
}
