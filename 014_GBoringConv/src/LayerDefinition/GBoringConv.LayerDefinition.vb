' Object model that XmlSerializer maps to and from a LayerDefinition document and the symbol
' styles it uses. The root LayerDefinition adds a version attribute to LayerDefinitionType, whose
' single Item is one of three layer kinds chosen by element name; DrawingLayerDefinitionType adds
' a sheet, a layer filter and a scale range to the shared base fields. Area rules carry a text
' label and a fill, and the point symbol classes all derive from SymbolType. Optional numbers and
' booleans follow the serializer's Specified convention: a paired Boolean marked XmlIgnore decides
' whether the value is written, and reading sets it when the element is present.
Option Strict Off
Option Explicit On

Namespace LayerDefinition
    ''' <summary>
    ''' Root element named after the class, LayerDefinition, in no namespace; the type is anonymous,
    ''' so it has no XML type name, and it inherits Item from LayerDefinitionType.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
    Public Class LayerDefinition
        Inherits LayerDefinitionType
        
        ''' <summary>
        ''' Written as the version attribute on the root element; a Nothing value writes no
        ''' attribute.
        ''' </summary>
        Private versionField As String
        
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
    Public Class LayerDefinitionType
        
        ''' <summary>
        ''' Choice of three element names: reading a DrawingLayerDefinition, GridLayerDefinition or
        ''' VectorLayerDefinition element yields an instance of the matching class, and writing
        ''' picks the element name from the runtime type. For example, assigning a
        ''' DrawingLayerDefinitionType writes a DrawingLayerDefinition element. A value whose type
        ''' is exactly BaseLayerDefinitionType matches none of the three mappings, so the serializer
        ''' cannot write it.
        ''' </summary>
        Private itemField As BaseLayerDefinitionType
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("DrawingLayerDefinition", GetType(DrawingLayerDefinitionType)),  _
         System.Xml.Serialization.XmlElementAttribute("GridLayerDefinition", GetType(GridLayerDefinitionType)),  _
         System.Xml.Serialization.XmlElementAttribute("VectorLayerDefinition", GetType(VectorLayerDefinitionType))>  _
        Public Property Item() As BaseLayerDefinitionType
            Get
                Return Me.itemField
            End Get
            Set
                Me.itemField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class DrawingLayerDefinitionType
        Inherits BaseLayerDefinitionType
        
        ''' <summary>
        ''' Sheet and layer filter are plain strings passed through unchanged; the filter text is
        ''' not parsed here.
        ''' </summary>
        Private sheetField As String
        
        Private layerFilterField As String
        
        ''' <summary>
        ''' MinScale is written only when MinScaleSpecified is True. For example, MinScale 0 with
        ''' the flag False writes nothing and reads back as 0 and False; setting 1000 without also
        ''' setting the flag still writes nothing, so the two must be set together.
        ''' </summary>
        Private minScaleField As Double
        
        ''' <summary>
        ''' Never serialized itself, because its property carries XmlIgnore; the serializer links it
        ''' to MinScale by the name MinScaleSpecified.
        ''' </summary>
        Private minScaleFieldSpecified As Boolean
        
        ''' <summary>
        ''' Same pairing as MinScale, through MaxScaleSpecified; nothing checks that MaxScale is at
        ''' least MinScale.
        ''' </summary>
        Private maxScaleField As Double
        
        Private maxScaleFieldSpecified As Boolean
        
        '''<remarks/>
        Public Property Sheet() As String
            Get
                Return Me.sheetField
            End Get
            Set
                Me.sheetField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property LayerFilter() As String
            Get
                Return Me.layerFilterField
            End Get
            Set
                Me.layerFilterField = value
            End Set
        End Property

        '''<remarks/>
        Public Property MinScale() As Double
            Get
                Return Me.minScaleField
            End Get
            Set
                Me.minScaleField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property MinScaleSpecified() As Boolean
            Get
                Return Me.minScaleFieldSpecified
            End Get
            Set
                Me.minScaleFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property MaxScale() As Double
            Get
                Return Me.maxScaleField
            End Get
            Set
                Me.maxScaleField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property MaxScaleSpecified() As Boolean
            Get
                Return Me.maxScaleFieldSpecified
            End Get
            Set
                Me.maxScaleFieldSpecified = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(GridLayerDefinitionType)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(VectorLayerDefinitionType)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(DrawingLayerDefinitionType))>  _
    Public Class BaseLayerDefinitionType
        
        ''' <summary>
        ''' Base for the layer kinds; its XmlInclude list registers the three derived classes so a
        ''' value typed as this class can be written as any of them. ResourceId is a plain string.
        ''' </summary>
        Private resourceIdField As String
        
        ''' <summary>
        ''' Opacity defaults to 0 and no range is enforced, so values such as 1.5 or -1 are stored
        ''' and written as given.
        ''' </summary>
        Private opacityField As Double
        
        ''' <summary>
        ''' OpacitySpecified must be True for Opacity to be written; reading a layer that has an
        ''' Opacity element sets it True.
        ''' </summary>
        Private opacityFieldSpecified As Boolean
        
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
        Public Property Opacity() As Double
            Get
                Return Me.opacityField
            End Get
            Set
                Me.opacityField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property OpacitySpecified() As Boolean
            Get
                Return Me.opacityFieldSpecified
            End Get
            Set
                Me.opacityFieldSpecified = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(TypeName:="AreaTypeStyleType")>  _
    Public Class AreaTypeStyleType1
        
        ''' <summary>
        ''' The class name ends in 1, but XmlTypeAttribute gives it the XML type name
        ''' AreaTypeStyleType, so schemas and documents see the unsuffixed name. Rules are written
        ''' as repeated AreaRule elements with no wrapper, and Nothing writes none.
        ''' </summary>
        Private areaRuleField() As AreaRuleType
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("AreaRule")>  _
        Public Property AreaRule() As AreaRuleType()
            Get
                Return Me.areaRuleField
            End Get
            Set
                Me.areaRuleField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class AreaRuleType
        
        ''' <summary>
        ''' Legend label and filter are text kept as written; the filter is not evaluated by this
        ''' model.
        ''' </summary>
        Private legendLabelField As String
        
        Private filterField As String
        
        ''' <summary>
        ''' Optional label, serialized as a Label element of TextSymbolType together with the
        ''' SymbolType fields it inherits; Nothing writes no Label element.
        ''' </summary>
        Private labelField As TextSymbolType
        
        ''' <summary>
        ''' Written under the element name AreaSymbolization2D rather than the property name Item.
        ''' </summary>
        Private itemField As AreaSymbolizationFillType
        
        '''<remarks/>
        Public Property LegendLabel() As String
            Get
                Return Me.legendLabelField
            End Get
            Set
                Me.legendLabelField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Filter() As String
            Get
                Return Me.filterField
            End Get
            Set
                Me.filterField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Label() As TextSymbolType
            Get
                Return Me.labelField
            End Get
            Set
                Me.labelField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("AreaSymbolization2D")>  _
        Public Property Item() As AreaSymbolizationFillType
            Get
                Return Me.itemField
            End Get
            Set
                Me.itemField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class TextSymbolType
        Inherits SymbolType
        
        ''' <summary>
        ''' Text fields for a label; Bold, Italic and Underlined are strings here, unlike the
        ''' Boolean versions on FontSymbolType, so they have no Specified flag and are written
        ''' exactly as stored whenever not Nothing.
        ''' </summary>
        Private textField As String
        
        Private fontNameField As String
        
        ''' <summary>
        ''' Foreground and background colours are strings; nothing converts or checks their format.
        ''' </summary>
        Private foregroundColorField As String
        
        Private backgroundColorField As String
        
        Private backgroundStyleField As BackgroundStyleType
        
        ''' <summary>
        ''' Alignments are strings, so any value is accepted and written unchanged.
        ''' </summary>
        Private horizontalAlignmentField As String
        
        Private verticalAlignmentField As String
        
        Private boldField As String
        
        Private italicField As String
        
        Private underlinedField As String
        
        ''' <summary>
        ''' Nested AdvancedPlacement element whose type is anonymous; a Nothing value writes no
        ''' element.
        ''' </summary>
        Private advancedPlacementField As TextSymbolTypeAdvancedPlacement
        
        '''<remarks/>
        Public Property Text() As String
            Get
                Return Me.textField
            End Get
            Set
                Me.textField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property FontName() As String
            Get
                Return Me.fontNameField
            End Get
            Set
                Me.fontNameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ForegroundColor() As String
            Get
                Return Me.foregroundColorField
            End Get
            Set
                Me.foregroundColorField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property BackgroundColor() As String
            Get
                Return Me.backgroundColorField
            End Get
            Set
                Me.backgroundColorField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property BackgroundStyle() As BackgroundStyleType
            Get
                Return Me.backgroundStyleField
            End Get
            Set
                Me.backgroundStyleField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property HorizontalAlignment() As String
            Get
                Return Me.horizontalAlignmentField
            End Get
            Set
                Me.horizontalAlignmentField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property VerticalAlignment() As String
            Get
                Return Me.verticalAlignmentField
            End Get
            Set
                Me.verticalAlignmentField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Bold() As String
            Get
                Return Me.boldField
            End Get
            Set
                Me.boldField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Italic() As String
            Get
                Return Me.italicField
            End Get
            Set
                Me.italicField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Underlined() As String
            Get
                Return Me.underlinedField
            End Get
            Set
                Me.underlinedField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property AdvancedPlacement() As TextSymbolTypeAdvancedPlacement
            Get
                Return Me.advancedPlacementField
            End Get
            Set
                Me.advancedPlacementField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
    Public Class TextSymbolTypeAdvancedPlacement
        
        ''' <summary>
        ''' ScaleLimit is written only when ScaleLimitSpecified is True, the same pairing used for
        ''' the scale range on drawing layers; 0 with the flag False writes nothing.
        ''' </summary>
        Private scaleLimitField As Double
        
        Private scaleLimitFieldSpecified As Boolean
        
        '''<remarks/>
        Public Property ScaleLimit() As Double
            Get
                Return Me.scaleLimitField
            End Get
            Set
                Me.scaleLimitField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property ScaleLimitSpecified() As Boolean
            Get
                Return Me.scaleLimitFieldSpecified
            End Get
            Set
                Me.scaleLimitFieldSpecified = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(BlockSymbolType)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(W2DSymbolType)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(FontSymbolType)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(ImageSymbolType)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(MarkSymbolType)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(TextSymbolType))>  _
    Public Class SymbolType
        
        ''' <summary>
        ''' Shared symbol fields inherited by the six classes in the XmlInclude list, which lets a
        ''' value typed as SymbolType be written as any of them.
        ''' </summary>
        Private unitField As LengthUnitType
        
        ''' <summary>
        ''' Unit and SizeContext are written as child elements using their own types' XML mapping.
        ''' </summary>
        Private sizeContextField As SizeContextType
        
        ''' <summary>
        ''' Size and rotation are strings, so any text passes through unparsed.
        ''' </summary>
        Private sizeXField As String
        
        Private sizeYField As String
        
        Private rotationField As String
        
        ''' <summary>
        ''' MaintainAspect is written only when MaintainAspectSpecified is True; with the flag False
        ''' the element is omitted even when the value is True.
        ''' </summary>
        Private maintainAspectField As Boolean
        
        Private maintainAspectFieldSpecified As Boolean
        
        ''' <summary>
        ''' The X insertion point is a string with no flag, while Y is a Double with a Specified
        ''' flag, so they follow different rules: X is written whenever not Nothing, Y only when its
        ''' flag is set.
        ''' </summary>
        Private insertionPointXField As String
        
        ''' <summary>
        ''' For example, InsertionPointY 0.5 with InsertionPointYSpecified False writes no
        ''' InsertionPointY element.
        ''' </summary>
        Private insertionPointYField As Double
        
        Private insertionPointYFieldSpecified As Boolean
        
        '''<remarks/>
        Public Property Unit() As LengthUnitType
            Get
                Return Me.unitField
            End Get
            Set
                Me.unitField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property SizeContext() As SizeContextType
            Get
                Return Me.sizeContextField
            End Get
            Set
                Me.sizeContextField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property SizeX() As String
            Get
                Return Me.sizeXField
            End Get
            Set
                Me.sizeXField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property SizeY() As String
            Get
                Return Me.sizeYField
            End Get
            Set
                Me.sizeYField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Rotation() As String
            Get
                Return Me.rotationField
            End Get
            Set
                Me.rotationField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property MaintainAspect() As Boolean
            Get
                Return Me.maintainAspectField
            End Get
            Set
                Me.maintainAspectField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property MaintainAspectSpecified() As Boolean
            Get
                Return Me.maintainAspectFieldSpecified
            End Get
            Set
                Me.maintainAspectFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property InsertionPointX() As String
            Get
                Return Me.insertionPointXField
            End Get
            Set
                Me.insertionPointXField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property InsertionPointY() As Double
            Get
                Return Me.insertionPointYField
            End Get
            Set
                Me.insertionPointYField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property InsertionPointYSpecified() As Boolean
            Get
                Return Me.insertionPointYFieldSpecified
            End Get
            Set
                Me.insertionPointYFieldSpecified = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class BlockSymbolType
        Inherits SymbolType
        
        ''' <summary>
        ''' Drawing and block names are strings written as child elements when not Nothing,
        ''' alongside the inherited SymbolType fields.
        ''' </summary>
        Private drawingNameField As String
        
        Private blockNameField As String
        
        ''' <summary>
        ''' Block and layer colours are text written as given, with no format check.
        ''' </summary>
        Private blockColorField As String
        
        Private layerColorField As String
        
        '''<remarks/>
        Public Property DrawingName() As String
            Get
                Return Me.drawingNameField
            End Get
            Set
                Me.drawingNameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property BlockName() As String
            Get
                Return Me.blockNameField
            End Get
            Set
                Me.blockNameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property BlockColor() As String
            Get
                Return Me.blockColorField
            End Get
            Set
                Me.blockColorField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property LayerColor() As String
            Get
                Return Me.layerColorField
            End Get
            Set
                Me.layerColorField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class W2DSymbolType
        Inherits SymbolType
        
        ''' <summary>
        ''' Nested W2DSymbol element whose anonymous type holds a resource reference and a library
        ''' item name.
        ''' </summary>
        Private w2DSymbolField As W2DSymbolTypeW2DSymbol
        
        ''' <summary>
        ''' Fill, line and text colours are kept as text; nothing checks their format.
        ''' </summary>
        Private fillColorField As String
        
        Private lineColorField As String
        
        Private textColorField As String
        
        '''<remarks/>
        Public Property W2DSymbol() As W2DSymbolTypeW2DSymbol
            Get
                Return Me.w2DSymbolField
            End Get
            Set
                Me.w2DSymbolField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property FillColor() As String
            Get
                Return Me.fillColorField
            End Get
            Set
                Me.fillColorField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property LineColor() As String
            Get
                Return Me.lineColorField
            End Get
            Set
                Me.lineColorField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property TextColor() As String
            Get
                Return Me.textColorField
            End Get
            Set
                Me.textColorField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
    Public Class W2DSymbolTypeW2DSymbol
        
        ''' <summary>
        ''' Typed as Object, so the serializer binds these to no specific class, and a caller must
        ''' test the runtime type before using the value.
        ''' </summary>
        Private resourceIdField As Object
        
        Private libraryItemNameField As Object
        
        '''<remarks/>
        Public Property ResourceId() As Object
            Get
                Return Me.resourceIdField
            End Get
            Set
                Me.resourceIdField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property LibraryItemName() As Object
            Get
                Return Me.libraryItemNameField
            End Get
            Set
                Me.libraryItemNameField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class FontSymbolType
        Inherits SymbolType
        
        ''' <summary>
        ''' FontName and Character are strings; Character holds whatever text is set and is not
        ''' limited to one character.
        ''' </summary>
        Private fontNameField As String
        
        Private characterField As String
        
        ''' <summary>
        ''' Bold, Italic and Underlined each pair with their own Specified flag; for example, Bold
        ''' True with BoldSpecified False writes no Bold element, and reading a document without
        ''' Bold leaves both False.
        ''' </summary>
        Private boldField As Boolean
        
        Private boldFieldSpecified As Boolean
        
        Private italicField As Boolean
        
        Private italicFieldSpecified As Boolean
        
        Private underlinedField As Boolean
        
        Private underlinedFieldSpecified As Boolean
        
        ''' <summary>
        ''' Foreground colour is plain text, written when not Nothing.
        ''' </summary>
        Private foregroundColorField As String
        
        '''<remarks/>
        Public Property FontName() As String
            Get
                Return Me.fontNameField
            End Get
            Set
                Me.fontNameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Character() As String
            Get
                Return Me.characterField
            End Get
            Set
                Me.characterField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Bold() As Boolean
            Get
                Return Me.boldField
            End Get
            Set
                Me.boldField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property BoldSpecified() As Boolean
            Get
                Return Me.boldFieldSpecified
            End Get
            Set
                Me.boldFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Italic() As Boolean
            Get
                Return Me.italicField
            End Get
            Set
                Me.italicField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property ItalicSpecified() As Boolean
            Get
                Return Me.italicFieldSpecified
            End Get
            Set
                Me.italicFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Underlined() As Boolean
            Get
                Return Me.underlinedField
            End Get
            Set
                Me.underlinedField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property UnderlinedSpecified() As Boolean
            Get
                Return Me.underlinedFieldSpecified
            End Get
            Set
                Me.underlinedFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ForegroundColor() As String
            Get
                Return Me.foregroundColorField
            End Get
            Set
                Me.foregroundColorField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ImageSymbolType
        Inherits SymbolType
        
        ''' <summary>
        ''' Holds either a Byte array, written as a hexBinary Content element, or an
        ''' ImageSymbolTypeImage, written as an Image element; the runtime type picks the element.
        ''' For example, the bytes 0x01 and 0xAB are written as the text 01AB.
        ''' </summary>
        Private itemField As Object
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("Content", GetType(Byte()), DataType:="hexBinary"),  _
         System.Xml.Serialization.XmlElementAttribute("Image", GetType(ImageSymbolTypeImage))>  _
        Public Property Item() As Object
            Get
                Return Me.itemField
            End Get
            Set
                Me.itemField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
    Public Class ImageSymbolTypeImage
        
        ''' <summary>
        ''' As in W2DSymbolTypeW2DSymbol, both references are typed as Object and returned exactly
        ''' as stored.
        ''' </summary>
        Private resourceIdField As Object
        
        Private libraryItemNameField As Object
        
        '''<remarks/>
        Public Property ResourceId() As Object
            Get
                Return Me.resourceIdField
            End Get
            Set
                Me.resourceIdField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property LibraryItemName() As Object
            Get
                Return Me.libraryItemNameField
            End Get
            Set
                Me.libraryItemNameField = value
            End Set
        End Property
    End Class
    
End Namespace
