/*
 * The contract for one combo entry: its display name, its image resource name and its code.
 */
namespace PTcmbloc.Entities.Interfaces
{
    public interface IPTComboItem
    {
        string ImageName { get; set; }
        string DisplayName { get; set; }
        string Code { get; set; }
    }
}
