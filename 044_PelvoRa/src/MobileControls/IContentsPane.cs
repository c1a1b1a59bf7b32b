/*
 * Contracts for titled panes; contents panes also accept a summary-mode call.
 */
namespace PelvoRa.MobileControls
{
    public interface IPanelPane
    {
        string Title { get; }
    }

    public interface IContentsPane : IPanelPane
    {
        void OnSetSummaryMode();
    }
}
