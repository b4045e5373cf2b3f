namespace BeldaZo.Model
{
    /// <summary>
    /// State of a node in TreeNodeData: a built-in (default) node, or one whose change needs the
    /// password.
    /// </summary>
    public enum TreeNodeStatus
    {
        Default,
        NeedsPass
    }
}
