namespace braraVio.ePost.Contracts
{
    /// <summary>A node whose content can be loaded anew (NodeContext.Update).</summary>
    public interface IUpdateReceiver
    {
        void Update();
    }

    /// <summary>A node that counts the operations that keep it busy.</summary>
    public interface IStateObserver
    {
        bool IsBusy { get; }
    }

    /// <summary>A node that shows the progress of its work.</summary>
    public interface IProgressAware
    {
        double Progress { get; set; }
    }

    /// <summary>A node that holds the exception and the warning of its last work.</summary>
    public interface IFailureAware
    {
        System.Exception Exception { get; set; }
    }

    /// <summary>A panel of the docking layout (DockContext).</summary>
    public interface IDockObject
    {
        string ContentId { get; }
    }

    /// <summary>An account of the mail client that a module loads (AccountFamilyController).</summary>
    public interface IAccountInfo
    {
    }

    /// <summary>Where a module's panel is placed in the layout (ModuleInfo.DefaultArrangement).</summary>
    public enum LayoutArrangement
    {
    }
}
