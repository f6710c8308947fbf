namespace CatalogoWeb.ServicioAcervo {
    using System.Runtime.Serialization;

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="cuentaAcervo", Namespace="http://schemas.datacontract.org/2004/07/ServicioAcervo2")]
    [System.SerializableAttribute()]
    public class cuentaAcervo : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {

        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int ejemplaresVinculadosField;
    
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int fichasAnaliticasField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int fichasEfectivasField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int totalEjemplaresField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int totalFichasField;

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
        public int ejemplaresVinculados {
            get {
                return this.ejemplaresVinculadosField;
            }
            set {
                if ((this.ejemplaresVinculadosField.Equals(value) != true)) {
                    this.ejemplaresVinculadosField = value;
                    this.RaisePropertyChanged("ejemplaresVinculados");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public int fichasAnaliticas {
            get {
                return this.fichasAnaliticasField;
            }
            set {
                if ((this.fichasAnaliticasField.Equals(value) != true)) {
                    this.fichasAnaliticasField = value;
                    this.RaisePropertyChanged("fichasAnaliticas");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public int fichasEfectivas {
            get {
                return this.fichasEfectivasField;
            }
            set {
                if ((this.fichasEfectivasField.Equals(value) != true)) {
                    this.fichasEfectivasField = value;
                    this.RaisePropertyChanged("fichasEfectivas");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public int totalEjemplares {
            get {
                return this.totalEjemplaresField;
            }
            set {
                if ((this.totalEjemplaresField.Equals(value) != true)) {
                    this.totalEjemplaresField = value;
                    this.RaisePropertyChanged("totalEjemplares");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public int totalFichas {
            get {
                return this.totalFichasField;
            }
            set {
                if ((this.totalFichasField.Equals(value) != true)) {
                    this.totalFichasField = value;
                    this.RaisePropertyChanged("totalFichas");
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
