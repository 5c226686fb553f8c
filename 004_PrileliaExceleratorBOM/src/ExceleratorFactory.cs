namespace Prilelia.Excelerator.BOM
{
    /// <summary>
    /// The module factory the module definition names (Prilelia.Standard.BOM.AddinDef.xml): the
    /// module's objects come from BOMExceleratorObjects.xml.
    /// </summary>
    public class ExceleratorFactory : Prilelia.Excelerator.IxleVo.Standard.ExceleratorFactory
    {
        protected override string AssemblyPath => "assembly://Prilelia.Excelerator.BOM/Prilelia.Excelerator.BOM/BOMExceleratorObjects.xml";
    }
}
