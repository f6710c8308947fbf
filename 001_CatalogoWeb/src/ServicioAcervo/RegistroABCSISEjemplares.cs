namespace CatalogoWeb.ServicioAcervo {
    using System.Runtime.Serialization;

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="RegistroABCSISEjemplares", Namespace="http://schemas.datacontract.org/2004/07/ServicioAcervo2")]
    [System.SerializableAttribute()]
    public class RegistroABCSISEjemplares : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {

        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private long EjemplarField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string EstadoField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string FEntregaField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private long IdBiblioField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string NombreBibField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string NumAdquiField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int TomoField;
       
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int VolumenField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string nommaterialField;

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
        public long Ejemplar {
            get {
                return this.EjemplarField;
            }
            set {
                if ((this.EjemplarField.Equals(value) != true)) {
                    this.EjemplarField = value;
                    this.RaisePropertyChanged("Ejemplar");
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
        public string FEntrega {
            get {
                return this.FEntregaField;
            }
            set {
                if ((object.ReferenceEquals(this.FEntregaField, value) != true)) {
                    this.FEntregaField = value;
                    this.RaisePropertyChanged("FEntrega");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public long IdBiblio {
            get {
                return this.IdBiblioField;
            }
            set {
                if ((this.IdBiblioField.Equals(value) != true)) {
                    this.IdBiblioField = value;
                    this.RaisePropertyChanged("IdBiblio");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string NombreBib {
            get {
                return this.NombreBibField;
            }
            set {
                if ((object.ReferenceEquals(this.NombreBibField, value) != true)) {
                    this.NombreBibField = value;
                    this.RaisePropertyChanged("NombreBib");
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
        public int Tomo {
            get {
                return this.TomoField;
            }
            set {
                if ((this.TomoField.Equals(value) != true)) {
                    this.TomoField = value;
                    this.RaisePropertyChanged("Tomo");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public int Volumen {
            get {
                return this.VolumenField;
            }
            set {
                if ((this.VolumenField.Equals(value) != true)) {
                    this.VolumenField = value;
                    this.RaisePropertyChanged("Volumen");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string nommaterial {
            get {
                return this.nommaterialField;
            }
            set {
                if ((object.ReferenceEquals(this.nommaterialField, value) != true)) {
                    this.nommaterialField = value;
                    this.RaisePropertyChanged("nommaterial");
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
