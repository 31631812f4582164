namespace Zendelor.AddIn
{
    /// <summary>
    /// The add-in side of the object factory (its members are 032's ObjectFactory.cs, linked): the
    /// script host hands it over as a non-proxiable type, so it is made here from the host's
    /// contract and works from the controller the data-script application sets into App.
    /// </summary>
    public partial class ObjectFactory
    {
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [System.ComponentModel.Browsable(false)]
        public ObjectFactory(System.AddIn.Contract.IContract contract, Microsoft.VisualStudio.Tools.Applications.TypeInfrastructureManager typeInfrastructureManager)
        {
        }
    }
}
