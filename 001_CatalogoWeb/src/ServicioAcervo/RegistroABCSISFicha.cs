namespace CatalogoWeb.ServicioAcervo {
    using System.Runtime.Serialization;

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="RegistroABCSISFicha", Namespace="http://schemas.datacontract.org/2004/07/ServicioAcervo2")]
    [System.SerializableAttribute()]
    public class RegistroABCSISFicha : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {

        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string BibliotecaField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ElAutorField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ElISBNField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ElTituloField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private long FichaNoField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private long IdFichaField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string LaClasificacionField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private long PagActualField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int TipoMaterialField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string TitRevField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private long TotalRegField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string idbiblioField;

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
        public string Biblioteca {
            get {
                return this.BibliotecaField;
            }
            set {
                if ((object.ReferenceEquals(this.BibliotecaField, value) != true)) {
                    this.BibliotecaField = value;
                    this.RaisePropertyChanged("Biblioteca");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ElAutor {
            get {
                return this.ElAutorField;
            }
            set {
                if ((object.ReferenceEquals(this.ElAutorField, value) != true)) {
                    this.ElAutorField = value;
                    this.RaisePropertyChanged("ElAutor");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ElISBN {
            get {
                return this.ElISBNField;
            }
            set {
                if ((object.ReferenceEquals(this.ElISBNField, value) != true)) {
                    this.ElISBNField = value;
                    this.RaisePropertyChanged("ElISBN");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ElTitulo {
            get {
                return this.ElTituloField;
            }
            set {
                if ((object.ReferenceEquals(this.ElTituloField, value) != true)) {
                    this.ElTituloField = value;
                    this.RaisePropertyChanged("ElTitulo");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public long FichaNo {
            get {
                return this.FichaNoField;
            }
            set {
                if ((this.FichaNoField.Equals(value) != true)) {
                    this.FichaNoField = value;
                    this.RaisePropertyChanged("FichaNo");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public long IdFicha {
            get {
                return this.IdFichaField;
            }
            set {
                if ((this.IdFichaField.Equals(value) != true)) {
                    this.IdFichaField = value;
                    this.RaisePropertyChanged("IdFicha");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string LaClasificacion {
            get {
                return this.LaClasificacionField;
            }
            set {
                if ((object.ReferenceEquals(this.LaClasificacionField, value) != true)) {
                    this.LaClasificacionField = value;
                    this.RaisePropertyChanged("LaClasificacion");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public long PagActual {
            get {
                return this.PagActualField;
            }
            set {
                if ((this.PagActualField.Equals(value) != true)) {
                    this.PagActualField = value;
                    this.RaisePropertyChanged("PagActual");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public int TipoMaterial {
            get {
                return this.TipoMaterialField;
            }
            set {
                if ((this.TipoMaterialField.Equals(value) != true)) {
                    this.TipoMaterialField = value;
                    this.RaisePropertyChanged("TipoMaterial");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string TitRev {
            get {
                return this.TitRevField;
            }
            set {
                if ((object.ReferenceEquals(this.TitRevField, value) != true)) {
                    this.TitRevField = value;
                    this.RaisePropertyChanged("TitRev");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public long TotalReg {
            get {
                return this.TotalRegField;
            }
            set {
                if ((this.TotalRegField.Equals(value) != true)) {
                    this.TotalRegField = value;
                    this.RaisePropertyChanged("TotalReg");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public string idbiblio {
            get {
                return this.idbiblioField;
            }
            set {
                if ((object.ReferenceEquals(this.idbiblioField, value) != true)) {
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
