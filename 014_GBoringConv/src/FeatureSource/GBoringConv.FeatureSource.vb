' Object model that XmlSerializer maps to and from a FeatureSource XML document. FeatureSourceType
' is the root element, in no XML namespace, and holds a provider name, name/value parameters,
' optional spatial contexts, two plain string settings, a version attribute and any number of
' extensions. Each extension adds calculated properties and attribute relates, and each relate
' pairs a feature-class property with an attribute-class property through RelatePropertyType
' items. Every property is a bare field wrapper with no checks, so any value, including Nothing,
' is stored and written as given.
Option Strict Off
Option Explicit On

Namespace FeatureSource
    ''' <summary>
    ''' Serialized as the FeatureSource element; properties without an XML attribute become child
    ''' elements named after the property.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlRootAttribute("FeatureSource", [Namespace]:="", IsNullable:=false)>  _
    Public Class FeatureSourceType
        
        ''' <summary>
        ''' Provider is written as a child element, not an attribute, and is left out of the XML
        ''' when Nothing.
        ''' </summary>
        Private providerField As String
        
        ''' <summary>
        ''' Written as repeated Parameter elements directly under the root, with no wrapping
        ''' element; a Nothing or empty array writes no Parameter element at all.
        ''' </summary>
        Private parameterField() As NameValuePairType
        
        ''' <summary>
        ''' Same unwrapped repetition as Parameter, under the element name
        ''' SupplementalSpatialContextInfo; each item carries a name and a coordinate system string.
        ''' </summary>
        Private supplementalSpatialContextInfoField() As SpatialContextType
        
        ''' <summary>
        ''' Plain string child element, written only when not Nothing; nothing here reads or
        ''' validates its content.
        ''' </summary>
        Private configurationDocumentField As String
        
        ''' <summary>
        ''' Like ConfigurationDocument, a bare string passed through unchanged.
        ''' </summary>
        Private longTransactionField As String
        
        ''' <summary>
        ''' Repeated Extension elements; their class is marked anonymous, so the schema gives the
        ''' element no named XML type of its own.
        ''' </summary>
        Private extensionField() As FeatureSourceTypeExtension
        
        ''' <summary>
        ''' The only XML attribute on the root, written as version on the FeatureSource element and
        ''' omitted when Nothing.
        ''' </summary>
        Private versionField As String
        
        '''<remarks/>
        Public Property Provider() As String
            Get
                Return Me.providerField
            End Get
            Set
                Me.providerField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("Parameter")>  _
        Public Property Parameter() As NameValuePairType()
            Get
                Return Me.parameterField
            End Get
            Set
                Me.parameterField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("SupplementalSpatialContextInfo")>  _
        Public Property SupplementalSpatialContextInfo() As SpatialContextType()
            Get
                Return Me.supplementalSpatialContextInfoField
            End Get
            Set
                Me.supplementalSpatialContextInfoField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ConfigurationDocument() As String
            Get
                Return Me.configurationDocumentField
            End Get
            Set
                Me.configurationDocumentField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property LongTransaction() As String
            Get
                Return Me.longTransactionField
            End Get
            Set
                Me.longTransactionField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("Extension")>  _
        Public Property Extension() As FeatureSourceTypeExtension()
            Get
                Return Me.extensionField
            End Get
            Set
                Me.extensionField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property version() As String
            Get
                Return Me.versionField
            End Get
            Set
                Me.versionField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class NameValuePairType
        
        ''' <summary>
        ''' One Parameter entry; Name and Value are both child elements rather than attributes, and
        ''' nothing checks for empty or duplicate names.
        ''' </summary>
        Private nameField As String
        
        Private valueField As String
        
        '''<remarks/>
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Value() As String
            Get
                Return Me.valueField
            End Get
            Set
                Me.valueField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RelatePropertyType
        
        ''' <summary>
        ''' One pairing inside a relate: a property on the feature-class side and the matching
        ''' property on the attribute-class side, both kept as text.
        ''' </summary>
        Private featureClassPropertyField As String
        
        Private attributeClassPropertyField As String
        
        '''<remarks/>
        Public Property FeatureClassProperty() As String
            Get
                Return Me.featureClassPropertyField
            End Get
            Set
                Me.featureClassPropertyField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property AttributeClassProperty() As String
            Get
                Return Me.attributeClassPropertyField
            End Get
            Set
                Me.attributeClassPropertyField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class AttributeRelateType
        
        ''' <summary>
        ''' Repeated RelateProperty elements directly inside an AttributeRelate, one per property
        ''' pair; Nothing writes none.
        ''' </summary>
        Private relatePropertyField() As RelatePropertyType
        
        ''' <summary>
        ''' Attribute class, resource reference and name are strings with no format check, each
        ''' written as a child element when not Nothing.
        ''' </summary>
        Private attributeClassField As String
        
        Private resourceIdField As String
        
        Private nameField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("RelateProperty")>  _
        Public Property RelateProperty() As RelatePropertyType()
            Get
                Return Me.relatePropertyField
            End Get
            Set
                Me.relatePropertyField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property AttributeClass() As String
            Get
                Return Me.attributeClassField
            End Get
            Set
                Me.attributeClassField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ResourceId() As String
            Get
                Return Me.resourceIdField
            End Get
            Set
                Me.resourceIdField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CalculatedPropertyType
        
        ''' <summary>
        ''' A name and an expression string kept exactly as written; nothing in this model parses or
        ''' evaluates the expression.
        ''' </summary>
        Private nameField As String
        
        Private expressionField As String
        
        '''<remarks/>
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Expression() As String
            Get
                Return Me.expressionField
            End Get
            Set
                Me.expressionField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SpatialContextType
        
        ''' <summary>
        ''' Spatial context entry whose coordinate system is kept as text, with no parsing here.
        ''' </summary>
        Private nameField As String
        
        Private coordinateSystemField As String
        
        '''<remarks/>
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property CoordinateSystem() As String
            Get
                Return Me.coordinateSystemField
            End Get
            Set
                Me.coordinateSystemField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
    Public Class FeatureSourceTypeExtension
        
        ''' <summary>
        ''' Repeated CalculatedProperty elements placed directly inside the Extension element.
        ''' </summary>
        Private calculatedPropertyField() As CalculatedPropertyType
        
        ''' <summary>
        ''' Repeated AttributeRelate elements, also unwrapped; each carries its own list of property
        ''' pairs.
        ''' </summary>
        Private attributeRelateField() As AttributeRelateType
        
        ''' <summary>
        ''' Name and FeatureClass are plain string child elements, left out of the XML when Nothing.
        ''' </summary>
        Private nameField As String
        
        Private featureClassField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("CalculatedProperty")>  _
        Public Property CalculatedProperty() As CalculatedPropertyType()
            Get
                Return Me.calculatedPropertyField
            End Get
            Set
                Me.calculatedPropertyField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("AttributeRelate")>  _
        Public Property AttributeRelate() As AttributeRelateType()
            Get
                Return Me.attributeRelateField
            End Get
            Set
                Me.attributeRelateField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property FeatureClass() As String
            Get
                Return Me.featureClassField
            End Get
            Set
                Me.featureClassField = value
            End Set
        End Property
    End Class
    
End Namespace
