namespace Zendelor.AddIn
{
    /// <summary>
    /// The add-in side of the object factory (its members are 032's ObjectFactory.cs, linked): the
    /// script host hands it over as a non-proxiable type, so it is made here from the host's
    /// contract and works from the controller the data-script application sets into App.
    /// </summary>
    public partial class ObjectFactory
    {
        /// <summary>The host's object factory behind the contract; null for a factory made from a controller.</summary>
        private readonly Microsoft.VisualStudio.Tools.Applications.RemoteObject m_HostFactory;
        private readonly Microsoft.VisualStudio.Tools.Applications.TypeInfrastructureManager m_TypeInfrastructureManager;

        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [System.ComponentModel.Browsable(false)]
        public ObjectFactory(System.AddIn.Contract.IContract contract, Microsoft.VisualStudio.Tools.Applications.TypeInfrastructureManager typeInfrastructureManager)
        {
            if (contract != null) m_HostFactory = new Microsoft.VisualStudio.Tools.Applications.RemoteObject(contract, typeInfrastructureManager);
            m_TypeInfrastructureManager = typeInfrastructureManager;
        }

        /// <summary>
        /// The database dialogue's configuration, which only the host makes (as VerifyApplication.CreateVerifyDBDialogConfig):
        /// the host's object factory makes it, and this returns its proxy, for callers that ask the object factory late-bound.
        /// </summary>
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [System.ComponentModel.Browsable(false)]
        public Verify.DBDialogConfig CreateNewDBDialogConfig()
        {
            if (m_HostFactory == null) throw new System.NotSupportedException("Only the object factory the Verify host hands over makes database dialogue configurations");
            object made = m_HostFactory.GetType().GetMethod("CreateNewDBDialogConfig", System.Type.EmptyTypes).Invoke(m_HostFactory, null);
            return made as Verify.DBDialogConfig ?? new Verify.DBDialogConfig(((Microsoft.VisualStudio.Tools.Applications.IProxy)made).Contract, m_TypeInfrastructureManager);
        }
    }
}
