 /*
  * Declares two events whose handler delegates are nested in the interface. One carries the data
  * source, the other the index and item of a copied result.
  */
 namespace Prilelia.Excelerator.Types.Interfaces
{
    public interface IBrowseEvents
    {
        event DataSourceSetEventHandler DataSourceSet;
        event AfterCopyResultEventHandler AfterCopyResult;
        delegate void DataSourceSetEventHandler(object source);
        delegate void AfterCopyResultEventHandler(int index, object item);
    }
}
