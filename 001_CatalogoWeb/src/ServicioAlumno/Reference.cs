#pragma warning disable 1591

namespace CatalogoWeb.ServicioAlumno {
    
    
    /// <summary>
    /// Clase que encapsula los datos de circulación históricos de un préstamo
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="RegistroABCSISpHistoricos", Namespace="http://schemas.datacontract.org/2004/07/ServicioAlumnos")]
    public partial class RegistroABCSISpHistoricos : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ClasificacionField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime FDevolucionField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime FPrestamoField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string NumAdquiField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private byte RenovacionesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string TipoMaterialField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string TipoPrestamoField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string TituloField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Clasificacion {
            get {
                return this.ClasificacionField;
            }
            set {
                if ((object.ReferenceEquals(this.ClasificacionField, value) != true)) {
                    this.ClasificacionField = value;
                    this.RaisePropertyChanged("Clasificacion");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime FDevolucion {
            get {
                return this.FDevolucionField;
            }
            set {
                if ((this.FDevolucionField.Equals(value) != true)) {
                    this.FDevolucionField = value;
                    this.RaisePropertyChanged("FDevolucion");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime FPrestamo {
            get {
                return this.FPrestamoField;
            }
            set {
                if ((this.FPrestamoField.Equals(value) != true)) {
                    this.FPrestamoField = value;
                    this.RaisePropertyChanged("FPrestamo");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string NumAdqui {
            get {
                return this.NumAdquiField;
            }
            set {
                if ((object.ReferenceEquals(this.NumAdquiField, value) != true)) {
                    this.NumAdquiField = value;
                    this.RaisePropertyChanged("NumAdqui");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public byte Renovaciones {
            get {
                return this.RenovacionesField;
            }
            set {
                if ((this.RenovacionesField.Equals(value) != true)) {
                    this.RenovacionesField = value;
                    this.RaisePropertyChanged("Renovaciones");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string TipoMaterial {
            get {
                return this.TipoMaterialField;
            }
            set {
                if ((object.ReferenceEquals(this.TipoMaterialField, value) != true)) {
                    this.TipoMaterialField = value;
                    this.RaisePropertyChanged("TipoMaterial");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string TipoPrestamo {
            get {
                return this.TipoPrestamoField;
            }
            set {
                if ((object.ReferenceEquals(this.TipoPrestamoField, value) != true)) {
                    this.TipoPrestamoField = value;
                    this.RaisePropertyChanged("TipoPrestamo");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Titulo {
            get {
                return this.TituloField;
            }
            set {
                if ((object.ReferenceEquals(this.TituloField, value) != true)) {
                    this.TituloField = value;
                    this.RaisePropertyChanged("Titulo");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAlumnos")]
    public partial class ABCSISFault : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    /// <summary>
    /// Escuelas de alumnos
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="RegistroABCSISEscuela", Namespace="http://schemas.datacontract.org/2004/07/ServicioAlumnos")]
    public partial class RegistroABCSISEscuela : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int IdEscuelaField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string NombreField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int IdEscuela {
            get {
                return this.IdEscuelaField;
            }
            set {
                if ((this.IdEscuelaField.Equals(value) != true)) {
                    this.IdEscuelaField = value;
                    this.RaisePropertyChanged("IdEscuela");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Nombre {
            get {
                return this.NombreField;
            }
            set {
                if ((object.ReferenceEquals(this.NombreField, value) != true)) {
                    this.NombreField = value;
                    this.RaisePropertyChanged("Nombre");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    /// <summary>
    /// Clase que maneja los datos de la cuenta de un usuario en concreto
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="RegistroABCSISDatosCuenta", Namespace="http://schemas.datacontract.org/2004/07/ServicioAlumnos")]
    public partial class RegistroABCSISDatosCuenta : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string CuentaField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string DependenciaField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string EstadoField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string NombreField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Cuenta {
            get {
                return this.CuentaField;
            }
            set {
                if ((object.ReferenceEquals(this.CuentaField, value) != true)) {
                    this.CuentaField = value;
                    this.RaisePropertyChanged("Cuenta");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Dependencia {
            get {
                return this.DependenciaField;
            }
            set {
                if ((object.ReferenceEquals(this.DependenciaField, value) != true)) {
                    this.DependenciaField = value;
                    this.RaisePropertyChanged("Dependencia");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Estado {
            get {
                return this.EstadoField;
            }
            set {
                if ((object.ReferenceEquals(this.EstadoField, value) != true)) {
                    this.EstadoField = value;
                    this.RaisePropertyChanged("Estado");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Nombre {
            get {
                return this.NombreField;
            }
            set {
                if ((object.ReferenceEquals(this.NombreField, value) != true)) {
                    this.NombreField = value;
                    this.RaisePropertyChanged("Nombre");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="RegistroABCSISMulta", Namespace="http://schemas.datacontract.org/2004/07/ServicioAlumnos")]
    public partial class RegistroABCSISMulta : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime FechaBloqueoField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private long MontoField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ObservacionField;

        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime FechaBloqueo {
            get {
                return this.FechaBloqueoField;
            }
            set {
                if ((this.FechaBloqueoField.Equals(value) != true)) {
                    this.FechaBloqueoField = value;
                    this.RaisePropertyChanged("FechaBloqueo");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public long Monto {
            get {
                return this.MontoField;
            }
            set {
                if ((this.MontoField.Equals(value) != true)) {
                    this.MontoField = value;
                    this.RaisePropertyChanged("Monto");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Observacion {
            get {
                return this.ObservacionField;
            }
            set {
                if ((object.ReferenceEquals(this.ObservacionField, value) != true)) {
                    this.ObservacionField = value;
                    this.RaisePropertyChanged("Observacion");
                }
            }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="RegistroABCSISAdeudo", Namespace="http://schemas.datacontract.org/2004/07/ServicioAlumnos")]
    public partial class RegistroABCSISAdeudo : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="RegistroABCSISpPendientes", Namespace="http://schemas.datacontract.org/2004/07/ServicioAlumnos")]
    public partial class RegistroABCSISpPendientes : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ClasificacionField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime FEntregaField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime FPrestamoField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string NumAdquiField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private byte RenovacionesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string TipoPrestamoField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string TituloField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int idbiblioField;

        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Clasificacion {
            get {
                return this.ClasificacionField;
            }
            set {
                if ((object.ReferenceEquals(this.ClasificacionField, value) != true)) {
                    this.ClasificacionField = value;
                    this.RaisePropertyChanged("Clasificacion");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime FEntrega {
            get {
                return this.FEntregaField;
            }
            set {
                if ((this.FEntregaField.Equals(value) != true)) {
                    this.FEntregaField = value;
                    this.RaisePropertyChanged("FEntrega");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime FPrestamo {
            get {
                return this.FPrestamoField;
            }
            set {
                if ((this.FPrestamoField.Equals(value) != true)) {
                    this.FPrestamoField = value;
                    this.RaisePropertyChanged("FPrestamo");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string NumAdqui {
            get {
                return this.NumAdquiField;
            }
            set {
                if ((object.ReferenceEquals(this.NumAdquiField, value) != true)) {
                    this.NumAdquiField = value;
                    this.RaisePropertyChanged("NumAdqui");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public byte Renovaciones {
            get {
                return this.RenovacionesField;
            }
            set {
                if ((this.RenovacionesField.Equals(value) != true)) {
                    this.RenovacionesField = value;
                    this.RaisePropertyChanged("Renovaciones");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string TipoPrestamo {
            get {
                return this.TipoPrestamoField;
            }
            set {
                if ((object.ReferenceEquals(this.TipoPrestamoField, value) != true)) {
                    this.TipoPrestamoField = value;
                    this.RaisePropertyChanged("TipoPrestamo");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Titulo {
            get {
                return this.TituloField;
            }
            set {
                if ((object.ReferenceEquals(this.TituloField, value) != true)) {
                    this.TituloField = value;
                    this.RaisePropertyChanged("Titulo");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public int idbiblio {
            get {
                return this.idbiblioField;
            }
            set {
                if ((this.idbiblioField.Equals(value) != true)) {
                    this.idbiblioField = value;
                    this.RaisePropertyChanged("idbiblio");
                }
            }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="RegistroABCSISReservado", Namespace="http://schemas.datacontract.org/2004/07/ServicioAlumnos")]
    public partial class RegistroABCSISReservado : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ClasificacionField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string NumAdquiField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string TituloField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int idbiblioField;

        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Clasificacion {
            get {
                return this.ClasificacionField;
            }
            set {
                if ((object.ReferenceEquals(this.ClasificacionField, value) != true)) {
                    this.ClasificacionField = value;
                    this.RaisePropertyChanged("Clasificacion");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string NumAdqui {
            get {
                return this.NumAdquiField;
            }
            set {
                if ((object.ReferenceEquals(this.NumAdquiField, value) != true)) {
                    this.NumAdquiField = value;
                    this.RaisePropertyChanged("NumAdqui");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Titulo {
            get {
                return this.TituloField;
            }
            set {
                if ((object.ReferenceEquals(this.TituloField, value) != true)) {
                    this.TituloField = value;
                    this.RaisePropertyChanged("Titulo");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public int idbiblio {
            get {
                return this.idbiblioField;
            }
            set {
                if ((this.idbiblioField.Equals(value) != true)) {
                    this.idbiblioField = value;
                    this.RaisePropertyChanged("idbiblio");
                }
            }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}

#pragma warning restore 1591
