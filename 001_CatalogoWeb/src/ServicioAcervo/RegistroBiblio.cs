namespace CatalogoWeb.ServicioAcervo {
    using System.Runtime.Serialization;


    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="RegistroBiblio", Namespace="http://schemas.datacontract.org/2004/07/ServicioAcervo2")]
    [System.SerializableAttribute()]
    public class RegistroBiblio : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {

        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private long FichasField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private long IdBibliotecaField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string NombreField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private long RegistrosField;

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
        public long Fichas {
            get {
                return this.FichasField;
            }
            set {
                if ((this.FichasField.Equals(value) != true)) {
                    this.FichasField = value;
                    this.RaisePropertyChanged("Fichas");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public long IdBiblioteca {
            get {
                return this.IdBibliotecaField;
            }
            set {
                if ((this.IdBibliotecaField.Equals(value) != true)) {
                    this.IdBibliotecaField = value;
                    this.RaisePropertyChanged("IdBiblioteca");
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

        [System.Runtime.Serialization.DataMemberAttribute()]
        public long Registros {
            get {
                return this.RegistrosField;
            }
            set {
                if ((this.RegistrosField.Equals(value) != true)) {
                    this.RegistrosField = value;
                    this.RaisePropertyChanged("Registros");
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
