namespace CatalogoWeb.ServicioAcervo {
    using System.Runtime.Serialization;


    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="FichaNo2", Namespace="http://schemas.datacontract.org/2004/07/ServicioAcervo2")]
    [System.SerializableAttribute()]
    public class FichaNo2 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {

        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string autorField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string clasificacionField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private long fichanoField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int idbibliotecaField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private long idfichaField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int idtipomaterialField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string tituloField;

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
        public string autor {
            get {
                return this.autorField;
            }
            set {
                if ((object.ReferenceEquals(this.autorField, value) != true)) {
                    this.autorField = value;
                    this.RaisePropertyChanged("autor");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string clasificacion {
            get {
                return this.clasificacionField;
            }
            set {
                if ((object.ReferenceEquals(this.clasificacionField, value) != true)) {
                    this.clasificacionField = value;
                    this.RaisePropertyChanged("clasificacion");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public long fichano {
            get {
                return this.fichanoField;
            }
            set {
                if ((this.fichanoField.Equals(value) != true)) {
                    this.fichanoField = value;
                    this.RaisePropertyChanged("fichano");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public int idbiblioteca {
            get {
                return this.idbibliotecaField;
            }
            set {
                if ((this.idbibliotecaField.Equals(value) != true)) {
                    this.idbibliotecaField = value;
                    this.RaisePropertyChanged("idbiblioteca");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public long idficha {
            get {
                return this.idfichaField;
            }
            set {
                if ((this.idfichaField.Equals(value) != true)) {
                    this.idfichaField = value;
                    this.RaisePropertyChanged("idficha");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public int idtipomaterial {
            get {
                return this.idtipomaterialField;
            }
            set {
                if ((this.idtipomaterialField.Equals(value) != true)) {
                    this.idtipomaterialField = value;
                    this.RaisePropertyChanged("idtipomaterial");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string titulo {
            get {
                return this.tituloField;
            }
            set {
                if ((object.ReferenceEquals(this.tituloField, value) != true)) {
                    this.tituloField = value;
                    this.RaisePropertyChanged("titulo");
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
