namespace CatalogoWeb.ServicioAcervo {
    using System.Runtime.Serialization;


    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="FichaLibrosCampos2", Namespace="http://schemas.datacontract.org/2004/07/ServicioAcervo2")]
    [System.SerializableAttribute()]
    public class FichaLibrosCampos2 : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {

        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int NumEjemplaresField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string contenidoField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string etiquetasinfoField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private long idfichaField;
    
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string indicador1Field;
    
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string indicador2Field;
    
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int jerarquiaField;
    
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int numetiquetaField;
    
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int posicionField;
    
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private char subcampoField;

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
        public int NumEjemplares {
            get {
                return this.NumEjemplaresField;
            }
            set {
                if ((this.NumEjemplaresField.Equals(value) != true)) {
                    this.NumEjemplaresField = value;
                    this.RaisePropertyChanged("NumEjemplares");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string contenido {
            get {
                return this.contenidoField;
            }
            set {
                if ((object.ReferenceEquals(this.contenidoField, value) != true)) {
                    this.contenidoField = value;
                    this.RaisePropertyChanged("contenido");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string etiquetasinfo {
            get {
                return this.etiquetasinfoField;
            }
            set {
                if ((object.ReferenceEquals(this.etiquetasinfoField, value) != true)) {
                    this.etiquetasinfoField = value;
                    this.RaisePropertyChanged("etiquetasinfo");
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
        public string indicador1 {
            get {
                return this.indicador1Field;
            }
            set {
                if ((object.ReferenceEquals(this.indicador1Field, value) != true)) {
                    this.indicador1Field = value;
                    this.RaisePropertyChanged("indicador1");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string indicador2 {
            get {
                return this.indicador2Field;
            }
            set {
                if ((object.ReferenceEquals(this.indicador2Field, value) != true)) {
                    this.indicador2Field = value;
                    this.RaisePropertyChanged("indicador2");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public int jerarquia {
            get {
                return this.jerarquiaField;
            }
            set {
                if ((this.jerarquiaField.Equals(value) != true)) {
                    this.jerarquiaField = value;
                    this.RaisePropertyChanged("jerarquia");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public int numetiqueta {
            get {
                return this.numetiquetaField;
            }
            set {
                if ((this.numetiquetaField.Equals(value) != true)) {
                    this.numetiquetaField = value;
                    this.RaisePropertyChanged("numetiqueta");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public int posicion {
            get {
                return this.posicionField;
            }
            set {
                if ((this.posicionField.Equals(value) != true)) {
                    this.posicionField = value;
                    this.RaisePropertyChanged("posicion");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public char subcampo {
            get {
                return this.subcampoField;
            }
            set {
                if ((this.subcampoField.Equals(value) != true)) {
                    this.subcampoField = value;
                    this.RaisePropertyChanged("subcampo");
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
