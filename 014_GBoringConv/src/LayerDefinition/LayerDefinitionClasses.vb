' Lays out layer definitions as plain object trees that System.Xml.Serialization.XmlSerializer
' reads from and writes to XML. Each class is a bag of private fields behind pass-through
' properties, with no logic or validation of its own. A vector or grid layer definition holds
' arrays of scale ranges. Each range holds styles, styles hold rules, and rules hold symbols,
' strokes, fills and colors, so the serializer walks down this tree from the root. Optional
' numbers travel with a Boolean ...Specified flag that decides whether their element is written.
' Polymorphic slots rely on XmlElement, XmlInclude and choice attributes to map element names to
' runtime types, so each flag or choice marker must be set alongside its value before serializing.
Option Strict Off
Option Explicit On

Imports System
Imports System.Xml.Serialization

Namespace LayerDefinition

    '''<remarks/>
    <System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class MarkSymbolType
        Inherits SymbolType

        ''' <summary>
        ''' Shape, Fill and Edge map to child elements of the same names. A Nothing reference is
        ''' left out when writing, and a missing element leaves the field Nothing after reading.
        ''' When a PointSymbolization2DType holds this class, it is written as a Mark element.
        ''' </summary>
        Private shapeField As ShapeType

        ''' <summary>
        ''' FillType is a class, so the property stores a reference. One FillType object can be
        ''' shared by several symbols, and a change made through one is seen through all of them.
        ''' </summary>
        Private fillField As FillType

        ''' <summary>
        ''' Edge uses the same StrokeType as area fills and line rules, so any change to
        ''' StrokeType's members changes the XML of all three.
        ''' </summary>
        Private edgeField As StrokeType

        '''<remarks/>
        Public Property Shape() As ShapeType
            Get
                Return Me.shapeField
            End Get
            Set(value As ShapeType)
                Me.shapeField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Fill() As FillType
            Get
                Return Me.fillField
            End Get
            Set(value As FillType)
                Me.fillField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Edge() As StrokeType
            Get
                Return Me.edgeField
            End Get
            Set(value As StrokeType)
                Me.edgeField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class FillType

        ''' <summary>
        ''' All three fill values are kept as raw text. Nothing here parses or checks the pattern
        ''' name or the colour strings, so a malformed value only surfaces where some consumer
        ''' interprets it.
        ''' </summary>
        Private fillPatternField As String

        Private foregroundColorField As String

        Private backgroundColorField As String

        '''<remarks/>
        Public Property FillPattern() As String
            Get
                ' On reading, a string field stays Nothing when its element is absent and becomes
                ' an empty string when the element is present but empty, so callers can tell the
                ' two cases apart.
                Return Me.fillPatternField
            End Get
            Set(value As String)
                Me.fillPatternField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ForegroundColor() As String
            Get
                Return Me.foregroundColorField
            End Get
            Set(value As String)
                Me.foregroundColorField = value
            End Set
        End Property

        '''<remarks/>
        Public Property BackgroundColor() As String
            Get
                Return Me.backgroundColorField
            End Get
            Set(value As String)
                Me.backgroundColorField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class StrokeType

        ''' <summary>
        ''' StrokeType serves as the Edge of a mark symbol, the Stroke of an area fill and each
        ''' LineSymbolization2D entry of a line rule, so changing its members reshapes the XML in
        ''' all of these places.
        ''' </summary>
        Private lineStyleField As String

        ''' <summary>
        ''' Thickness is held as a string, not a number, so the serializer copies whatever text the
        ''' element contains without numeric conversion. It is read together with Unit.
        ''' </summary>
        Private thicknessField As String

        Private colorField As String

        ''' <summary>
        ''' Unit is an enum with no ...Specified companion, so the serializer does not treat it as
        ''' optional. An unset Unit holds the enum's zero value.
        ''' </summary>
        Private unitField As LengthUnitType

        '''<remarks/>
        Public Property LineStyle() As String
            Get
                Return Me.lineStyleField
            End Get
            Set(value As String)
                Me.lineStyleField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Thickness() As String
            Get
                Return Me.thicknessField
            End Get
            Set(value As String)
                Me.thicknessField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Color() As String
            Get
                Return Me.colorField
            End Get
            Set(value As String)
                Me.colorField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Unit() As LengthUnitType
            Get
                Return Me.unitField
            End Get
            Set(value As LengthUnitType)
                Me.unitField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class AreaSymbolizationFillType
        Inherits AreaSymbolizationType

        ''' <summary>
        ''' The XmlInclude on AreaSymbolizationType lets the serializer accept this subclass
        ''' wherever the base type is declared, and it marks the object with an xsi:type attribute.
        ''' Without that attribute, a fill object in a base-typed slot would be rejected.
        ''' </summary>
        Private fillField As FillType

        ''' <summary>
        ''' Fill and Stroke are independent of each other. Either may be Nothing, and its element is
        ''' then omitted.
        ''' </summary>
        Private strokeField As StrokeType

        '''<remarks/>
        Public Property Fill() As FillType
            Get
                Return Me.fillField
            End Get
            Set(value As FillType)
                Me.fillField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Stroke() As StrokeType
            Get
                Return Me.strokeField
            End Get
            Set(value As StrokeType)
                Me.strokeField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.SerializableAttribute(), XmlInclude(GetType(AreaSymbolizationFillType)), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class AreaSymbolizationType

    End Class

    '''<remarks/>
    <System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class GridScaleRangeType

        ''' <summary>
        ''' MinScale is written only while MinScaleSpecified is True, and the serializer sets that
        ''' flag True when it reads the element. Example: MinScale = 0 with the flag False produces
        ''' no MinScale element, while the same 0 with the flag True writes an element holding 0.
        ''' </summary>
        Private minScaleField As Double

        ''' <summary>
        ''' The flag is the only thing that separates a missing bound from a bound of 0. Assigning
        ''' MinScale does not set the flag, so code that sets a value must also set
        ''' MinScaleSpecified = True, or the value is dropped when saving.
        ''' </summary>
        Private minScaleFieldSpecified As Boolean

        Private maxScaleField As Double

        Private maxScaleFieldSpecified As Boolean

        ''' <summary>
        ''' SurfaceStyle and ColorStyle are separate sub-objects. Either may be Nothing and is then
        ''' omitted.
        ''' </summary>
        Private surfaceStyleField As GridSurfaceStylizationType

        Private colorStyleField As GridColorStylizationType

        ''' <summary>
        ''' RebuildFactor has no ...Specified companion, so it is always written, as 0 if it was
        ''' never assigned.
        ''' </summary>
        Private rebuildFactorField As Double

        '''<remarks/>
        Public Property MinScale() As Double
            Get
                Return Me.minScaleField
            End Get
            Set(value As Double)
                Me.minScaleField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property MinScaleSpecified() As Boolean
            Get
                ' XmlIgnore keeps the flag from becoming an element of its own. The serializer
                ' still finds the flag by name, the value property's name plus Specified, so
                ' renaming either property breaks the pairing.
                Return Me.minScaleFieldSpecified
            End Get
            Set(value As Boolean)
                Me.minScaleFieldSpecified = value
            End Set
        End Property

        '''<remarks/>
        Public Property MaxScale() As Double
            Get
                Return Me.maxScaleField
            End Get
            Set(value As Double)
                Me.maxScaleField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property MaxScaleSpecified() As Boolean
            Get
                ' The same pairing controls MaxScale: with this flag False, MaxScale is neither
                ' written nor trusted after reading.
                Return Me.maxScaleFieldSpecified
            End Get
            Set(value As Boolean)
                Me.maxScaleFieldSpecified = value
            End Set
        End Property

        '''<remarks/>
        Public Property SurfaceStyle() As GridSurfaceStylizationType
            Get
                Return Me.surfaceStyleField
            End Get
            Set(value As GridSurfaceStylizationType)
                Me.surfaceStyleField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ColorStyle() As GridColorStylizationType
            Get
                Return Me.colorStyleField
            End Get
            Set(value As GridColorStylizationType)
                Me.colorStyleField = value
            End Set
        End Property

        '''<remarks/>
        Public Property RebuildFactor() As Double
            Get
                Return Me.rebuildFactorField
            End Get
            Set(value As Double)
                Me.rebuildFactorField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class GridSurfaceStylizationType

        ''' <summary>
        ''' Band and DefaultColor are strings that are written whenever they are not Nothing.
        ''' ZeroValue and Scale are optional doubles, each gated by its own ...Specified flag.
        ''' </summary>
        Private bandField As String

        Private zeroValueField As Double

        ''' <summary>
        ''' Example: reading XML that has a Scale element but no ZeroValue leaves ZeroValue at 0 and
        ''' ZeroValueSpecified False. A consumer must check the flag before treating 0 as a real
        ''' value.
        ''' </summary>
        Private zeroValueFieldSpecified As Boolean

        Private scaleField As Double

        Private scaleFieldSpecified As Boolean

        Private defaultColorField As String

        '''<remarks/>
        Public Property Band() As String
            Get
                Return Me.bandField
            End Get
            Set(value As String)
                Me.bandField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ZeroValue() As Double
            Get
                Return Me.zeroValueField
            End Get
            Set(value As Double)
                Me.zeroValueField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property ZeroValueSpecified() As Boolean
            Get
                Return Me.zeroValueFieldSpecified
            End Get
            Set(value As Boolean)
                Me.zeroValueFieldSpecified = value
            End Set
        End Property

        '''<remarks/>
        Public Property Scale() As Double
            Get
                Return Me.scaleField
            End Get
            Set(value As Double)
                Me.scaleField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property ScaleSpecified() As Boolean
            Get
                Return Me.scaleFieldSpecified
            End Get
            Set(value As Boolean)
                Me.scaleFieldSpecified = value
            End Set
        End Property

        '''<remarks/>
        Public Property DefaultColor() As String
            Get
                Return Me.defaultColorField
            End Get
            Set(value As String)
                Me.defaultColorField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class GridColorStylizationType

        ''' <summary>
        ''' Hillshade is omitted when it is Nothing. BrightnessFactor and ContrastFactor are each
        ''' written only while their ...Specified flag is True.
        ''' </summary>
        Private hillshadeField As HillshadeType

        ''' <summary>
        ''' TransparencyColor is typed as Object, so nothing in this class limits what is stored in
        ''' it. The serializer, not this class, decides whether the runtime value can be written.
        ''' </summary>
        Private transparencyColorField As Object

        Private brightnessFactorField As Double

        Private brightnessFactorFieldSpecified As Boolean

        Private contrastFactorField As Double

        Private contrastFactorFieldSpecified As Boolean

        ''' <summary>
        ''' The ColorRule array is written as a flat run of ColorRule elements directly inside the
        ''' parent, with no wrapper element. A Nothing array writes none, and reading collects every
        ''' ColorRule element into a new array in document order.
        ''' </summary>
        Private colorRuleField() As GridColorRuleType

        '''<remarks/>
        Public Property Hillshade() As HillshadeType
            Get
                Return Me.hillshadeField
            End Get
            Set(value As HillshadeType)
                Me.hillshadeField = value
            End Set
        End Property

        '''<remarks/>
        Public Property TransparencyColor() As Object
            Get
                Return Me.transparencyColorField
            End Get
            Set(value As Object)
                Me.transparencyColorField = value
            End Set
        End Property

        '''<remarks/>
        Public Property BrightnessFactor() As Double
            Get
                Return Me.brightnessFactorField
            End Get
            Set(value As Double)
                Me.brightnessFactorField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property BrightnessFactorSpecified() As Boolean
            Get
                Return Me.brightnessFactorFieldSpecified
            End Get
            Set(value As Boolean)
                Me.brightnessFactorFieldSpecified = value
            End Set
        End Property

        '''<remarks/>
        Public Property ContrastFactor() As Double
            Get
                Return Me.contrastFactorField
            End Get
            Set(value As Double)
                Me.contrastFactorField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property ContrastFactorSpecified() As Boolean
            Get
                Return Me.contrastFactorFieldSpecified
            End Get
            Set(value As Boolean)
                Me.contrastFactorFieldSpecified = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("ColorRule")> _
        Public Property ColorRule() As GridColorRuleType()
            Get
                Return Me.colorRuleField
            End Get
            Set(value As GridColorRuleType())
                Me.colorRuleField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class HillshadeType

        ''' <summary>
        ''' Azimuth and Altitude have no ...Specified flags, so both are always written, as 0 when
        ''' never set. Only ScaleFactor is optional.
        ''' </summary>
        Private bandField As String

        Private azimuthField As Double

        Private altitudeField As Double

        Private scaleFactorField As Double

        ''' <summary>
        ''' ScaleFactor is written only while this flag is True. After reading, a False flag means
        ''' the document had no ScaleFactor element and the 0 in the field is not a real value.
        ''' </summary>
        Private scaleFactorFieldSpecified As Boolean

        '''<remarks/>
        Public Property Band() As String
            Get
                Return Me.bandField
            End Get
            Set(value As String)
                Me.bandField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Azimuth() As Double
            Get
                Return Me.azimuthField
            End Get
            Set(value As Double)
                Me.azimuthField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Altitude() As Double
            Get
                Return Me.altitudeField
            End Get
            Set(value As Double)
                Me.altitudeField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ScaleFactor() As Double
            Get
                Return Me.scaleFactorField
            End Get
            Set(value As Double)
                Me.scaleFactorField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property ScaleFactorSpecified() As Boolean
            Get
                Return Me.scaleFactorFieldSpecified
            End Get
            Set(value As Boolean)
                Me.scaleFactorFieldSpecified = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class GridColorRuleType

        ''' <summary>
        ''' LegendLabel, Filter, Label and Color are each omitted when Nothing. Filter is kept as
        ''' unparsed text, and nothing here evaluates it.
        ''' </summary>
        Private legendLabelField As String

        Private filterField As String

        Private labelField As TextSymbolType

        ''' <summary>
        ''' Color wraps a choice among three element forms. GridColorType records which form is in
        ''' use.
        ''' </summary>
        Private colorField As GridColorType

        '''<remarks/>
        Public Property LegendLabel() As String
            Get
                Return Me.legendLabelField
            End Get
            Set(value As String)
                Me.legendLabelField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Filter() As String
            Get
                Return Me.filterField
            End Get
            Set(value As String)
                Me.filterField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Label() As TextSymbolType
            Get
                Return Me.labelField
            End Get
            Set(value As TextSymbolType)
                Me.labelField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Color() As GridColorType
            Get
                Return Me.colorField
            End Get
            Set(value As GridColorType)
                Me.colorField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class GridColorType

        ''' <summary>
        ''' Item holds one of three alternatives: a String for Band, a String for ExplicitColor, or
        ''' a GridColorBandsType for Bands. Because two alternatives share the String type, the
        ''' runtime type alone cannot pick the element name, so ItemElementName records which one
        ''' applies.
        ''' </summary>
        Private itemField As Object

        ''' <summary>
        ''' Before serializing, set ItemElementName to the ItemChoiceType member that matches Item.
        ''' The serializer writes the element it names and fails if Item's type does not fit that
        ''' element. On reading, the serializer sets it from the element it actually found. Example:
        ''' the same string written once as Band and once as ExplicitColor differs only in this
        ''' field.
        ''' </summary>
        Private itemElementNameField As ItemChoiceType

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("Band", GetType(String)), _
         System.Xml.Serialization.XmlElementAttribute("Bands", GetType(GridColorBandsType)), _
         System.Xml.Serialization.XmlElementAttribute("ExplicitColor", GetType(String)), _
         System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")> _
        Public Property Item() As Object
            Get
                ' XmlChoiceIdentifier refers to the ItemElementName property by name, so renaming
                ' that property breaks serialization of this class.
                Return Me.itemField
            End Get
            Set(value As Object)
                Me.itemField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property ItemElementName() As ItemChoiceType
            Get
                ' XmlIgnore keeps the choice marker from appearing as an element of its own. It
                ' shows up in the XML only through the element name written for Item.
                Return Me.itemElementNameField
            End Get
            Set(value As ItemChoiceType)
                Me.itemElementNameField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class GridColorBandsType

        ''' <summary>
        ''' The three channels are independent ChannelBandType objects, and any one left Nothing is
        ''' omitted from the XML.
        ''' </summary>
        Private redBandField As ChannelBandType

        Private greenBandField As ChannelBandType

        Private blueBandField As ChannelBandType

        '''<remarks/>
        Public Property RedBand() As ChannelBandType
            Get
                Return Me.redBandField
            End Get
            Set(value As ChannelBandType)
                Me.redBandField = value
            End Set
        End Property

        '''<remarks/>
        Public Property GreenBand() As ChannelBandType
            Get
                Return Me.greenBandField
            End Get
            Set(value As ChannelBandType)
                Me.greenBandField = value
            End Set
        End Property

        '''<remarks/>
        Public Property BlueBand() As ChannelBandType
            Get
                Return Me.blueBandField
            End Get
            Set(value As ChannelBandType)
                Me.blueBandField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class ChannelBandType

        ''' <summary>
        ''' Band is text, written whenever it is not Nothing. The four numeric bounds are each
        ''' optional and gated by their own ...Specified flag.
        ''' </summary>
        Private bandField As String

        ''' <summary>
        ''' LowBand and HighBand are doubles, while LowChannel and HighChannel are Bytes. A channel
        ''' value is therefore limited to 0 through 255, and a document value outside that range
        ''' makes reading fail.
        ''' </summary>
        Private lowBandField As Double

        Private lowBandFieldSpecified As Boolean

        Private highBandField As Double

        Private highBandFieldSpecified As Boolean

        ''' <summary>
        ''' Example: LowChannel = 0 with LowChannelSpecified = False writes nothing for the low
        ''' channel. A reader sees that the same as a document with no LowChannel element. Only with
        ''' the flag True is the 0 written.
        ''' </summary>
        Private lowChannelField As Byte

        Private lowChannelFieldSpecified As Boolean

        Private highChannelField As Byte

        Private highChannelFieldSpecified As Boolean

        '''<remarks/>
        Public Property Band() As String
            Get
                Return Me.bandField
            End Get
            Set(value As String)
                Me.bandField = value
            End Set
        End Property

        '''<remarks/>
        Public Property LowBand() As Double
            Get
                Return Me.lowBandField
            End Get
            Set(value As Double)
                Me.lowBandField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property LowBandSpecified() As Boolean
            Get
                Return Me.lowBandFieldSpecified
            End Get
            Set(value As Boolean)
                Me.lowBandFieldSpecified = value
            End Set
        End Property

        '''<remarks/>
        Public Property HighBand() As Double
            Get
                Return Me.highBandField
            End Get
            Set(value As Double)
                Me.highBandField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property HighBandSpecified() As Boolean
            Get
                Return Me.highBandFieldSpecified
            End Get
            Set(value As Boolean)
                Me.highBandFieldSpecified = value
            End Set
        End Property

        '''<remarks/>
        Public Property LowChannel() As Byte
            Get
                Return Me.lowChannelField
            End Get
            Set(value As Byte)
                Me.lowChannelField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property LowChannelSpecified() As Boolean
            Get
                Return Me.lowChannelFieldSpecified
            End Get
            Set(value As Boolean)
                Me.lowChannelFieldSpecified = value
            End Set
        End Property

        '''<remarks/>
        Public Property HighChannel() As Byte
            Get
                Return Me.highChannelField
            End Get
            Set(value As Byte)
                Me.highChannelField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property HighChannelSpecified() As Boolean
            Get
                Return Me.highChannelFieldSpecified
            End Get
            Set(value As Boolean)
                Me.highChannelFieldSpecified = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class LineTypeStyleType

        ''' <summary>
        ''' Line rules are written as repeated LineRule elements directly inside this style, with no
        ''' wrapper. Array order is XML order, and a Nothing array writes no rules.
        ''' </summary>
        Private lineRuleField() As LineRuleType

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("LineRule")> _
        Public Property LineRule() As LineRuleType()
            Get
                Return Me.lineRuleField
            End Get
            Set(value As LineRuleType())
                Me.lineRuleField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class LineRuleType

        ''' <summary>
        ''' LegendLabel, Filter and Label are each written only when they are not Nothing. Filter
        ''' stays unparsed text.
        ''' </summary>
        Private legendLabelField As String

        Private filterField As String

        Private labelField As TextSymbolType

        ''' <summary>
        ''' Each StrokeType in the array becomes a separate LineSymbolization2D element. One rule
        ''' can therefore stack several strokes, written and read back in array order.
        ''' </summary>
        Private itemsField() As StrokeType

        '''<remarks/>
        Public Property LegendLabel() As String
            Get
                Return Me.legendLabelField
            End Get
            Set(value As String)
                Me.legendLabelField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Filter() As String
            Get
                Return Me.filterField
            End Get
            Set(value As String)
                Me.filterField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Label() As TextSymbolType
            Get
                Return Me.labelField
            End Get
            Set(value As TextSymbolType)
                Me.labelField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("LineSymbolization2D")> _
        Public Property Items() As StrokeType()
            Get
                Return Me.itemsField
            End Get
            Set(value As StrokeType())
                Me.itemsField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class PointSymbolizationType

    End Class

    '''<remarks/>
    <System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class PointSymbolization2DType

        ''' <summary>
        ''' Item is typed as the SymbolType base, and its runtime type picks the element name. A
        ''' MarkSymbolType is written as Mark, a FontSymbolType as Font, and likewise for Block,
        ''' Image and W2D. On reading, the element name decides which of these classes is created.
        ''' </summary>
        Private itemField As SymbolType

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("Block", GetType(BlockSymbolType)), _
         System.Xml.Serialization.XmlElementAttribute("Font", GetType(FontSymbolType)), _
         System.Xml.Serialization.XmlElementAttribute("Image", GetType(ImageSymbolType)), _
         System.Xml.Serialization.XmlElementAttribute("Mark", GetType(MarkSymbolType)), _
         System.Xml.Serialization.XmlElementAttribute("W2D", GetType(W2DSymbolType))> _
        Public Property Item() As SymbolType
            Get
                ' A SymbolType subclass that is not one of the five listed has no element name, so
                ' writing it fails. A Nothing Item writes no symbol element.
                Return Me.itemField
            End Get
            Set(value As SymbolType)
                Me.itemField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class PointRuleType

        ''' <summary>
        ''' LegendLabel, Filter and Label behave as in a line rule. Unlike a line rule's stroke
        ''' array, the symbolization here is a single object.
        ''' </summary>
        Private legendLabelField As String

        Private filterField As String

        Private labelField As TextSymbolType

        ''' <summary>
        ''' The XmlElement attribute maps this one object to a PointSymbolization2D element, and
        ''' that element is omitted when Item is Nothing.
        ''' </summary>
        Private itemField As PointSymbolization2DType

        '''<remarks/>
        Public Property LegendLabel() As String
            Get
                Return Me.legendLabelField
            End Get
            Set(value As String)
                Me.legendLabelField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Filter() As String
            Get
                Return Me.filterField
            End Get
            Set(value As String)
                Me.filterField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Label() As TextSymbolType
            Get
                Return Me.labelField
            End Get
            Set(value As TextSymbolType)
                Me.labelField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("PointSymbolization2D")> _
        Public Property Item() As PointSymbolization2DType
            Get
                Return Me.itemField
            End Get
            Set(value As PointSymbolization2DType)
                Me.itemField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class PointTypeStyleType

        ''' <summary>
        ''' DisplayAsText and AllowOverpost are Booleans without ...Specified flags, so both are
        ''' always written, as False unless set.
        ''' </summary>
        Private displayAsTextField As Boolean

        Private allowOverpostField As Boolean

        ''' <summary>
        ''' PointRule entries appear as repeated PointRule elements in array order, with no
        ''' enclosing element.
        ''' </summary>
        Private pointRuleField() As PointRuleType

        '''<remarks/>
        Public Property DisplayAsText() As Boolean
            Get
                Return Me.displayAsTextField
            End Get
            Set(value As Boolean)
                Me.displayAsTextField = value
            End Set
        End Property

        '''<remarks/>
        Public Property AllowOverpost() As Boolean
            Get
                Return Me.allowOverpostField
            End Get
            Set(value As Boolean)
                Me.allowOverpostField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("PointRule")> _
        Public Property PointRule() As PointRuleType()
            Get
                Return Me.pointRuleField
            End Get
            Set(value As PointRuleType())
                Me.pointRuleField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class VectorScaleRangeType

        ''' <summary>
        ''' MinScale and MaxScale use the same ...Specified gating as the grid scale range. The
        ''' setters store whatever values they are given, including a MinScale larger than MaxScale.
        ''' </summary>
        Private minScaleField As Double

        Private minScaleFieldSpecified As Boolean

        Private maxScaleField As Double

        Private maxScaleFieldSpecified As Boolean

        ''' <summary>
        ''' Items is a mixed Object array whose runtime element types choose the element names.
        ''' AreaTypeStyleType1 becomes AreaTypeStyle, LineTypeStyleType becomes LineTypeStyle and
        ''' PointTypeStyleType becomes PointTypeStyle. Elements follow array order, so one range can
        ''' interleave several styles of each kind.
        ''' </summary>
        Private itemsField() As Object

        '''<remarks/>
        Public Property MinScale() As Double
            Get
                Return Me.minScaleField
            End Get
            Set(value As Double)
                Me.minScaleField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property MinScaleSpecified() As Boolean
            Get
                Return Me.minScaleFieldSpecified
            End Get
            Set(value As Boolean)
                Me.minScaleFieldSpecified = value
            End Set
        End Property

        '''<remarks/>
        Public Property MaxScale() As Double
            Get
                Return Me.maxScaleField
            End Get
            Set(value As Double)
                Me.maxScaleField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property MaxScaleSpecified() As Boolean
            Get
                Return Me.maxScaleFieldSpecified
            End Get
            Set(value As Boolean)
                Me.maxScaleFieldSpecified = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("AreaTypeStyle", GetType(AreaTypeStyleType1)), _
         System.Xml.Serialization.XmlElementAttribute("LineTypeStyle", GetType(LineTypeStyleType)), _
         System.Xml.Serialization.XmlElementAttribute("PointTypeStyle", GetType(PointTypeStyleType))> _
        Public Property Items() As Object()
            Get
                ' An object of any other type placed in Items has no element mapping, so writing
                ' fails. Reading rebuilds the array from whichever of the three style elements
                ' appear, in document order.
                Return Me.itemsField
            End Get
            Set(value As Object())
                Me.itemsField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class NameStringPairType

        ''' <summary>
        ''' A name and value pair. Both strings are written only when not Nothing, and nothing here
        ''' enforces unique names across an array of pairs.
        ''' </summary>
        Private nameField As String

        Private valueField As String

        '''<remarks/>
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(value As String)
                Me.nameField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Value() As String
            Get
                Return Me.valueField
            End Get
            Set(value As String)
                Me.valueField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class GridLayerDefinitionType
        Inherits BaseLayerDefinitionType

        ''' <summary>
        ''' Adds feature, geometry and filter text plus grid scale ranges to the members inherited
        ''' from BaseLayerDefinitionType. The serializer writes the inherited members before these.
        ''' The strings are stored as given; none is parsed or checked.
        ''' </summary>
        Private featureNameField As String

        Private geometryField As String

        Private filterField As String

        ''' <summary>
        ''' Each GridScaleRangeType becomes a GridScaleRange element, in array order and without a
        ''' wrapper. Nothing here checks whether ranges overlap.
        ''' </summary>
        Private gridScaleRangeField() As GridScaleRangeType

        '''<remarks/>
        Public Property FeatureName() As String
            Get
                Return Me.featureNameField
            End Get
            Set(value As String)
                Me.featureNameField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Geometry() As String
            Get
                Return Me.geometryField
            End Get
            Set(value As String)
                Me.geometryField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Filter() As String
            Get
                Return Me.filterField
            End Get
            Set(value As String)
                Me.filterField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("GridScaleRange")> _
        Public Property GridScaleRange() As GridScaleRangeType()
            Get
                Return Me.gridScaleRangeField
            End Get
            Set(value As GridScaleRangeType())
                Me.gridScaleRangeField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.SerializableAttribute(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class VectorLayerDefinitionType
        Inherits BaseLayerDefinitionType

        ''' <summary>
        ''' The serializer writes child elements in the order the properties are declared. Moving a
        ''' property here, or in any class of this file, changes the element order of the XML it
        ''' produces.
        ''' </summary>
        Private featureNameField As String

        ''' <summary>
        ''' FeatureNameType is an enum with no ...Specified companion, so it is not treated as
        ''' optional. An unset one holds the enum's zero value.
        ''' </summary>
        Private featureNameTypeField As FeatureNameType

        Private filterField As String

        ''' <summary>
        ''' Each NameStringPairType becomes its own PropertyMapping element, and pairs with
        ''' duplicate names are kept as separate entries.
        ''' </summary>
        Private propertyMappingField() As NameStringPairType

        Private geometryField As String

        Private urlField As String

        Private toolTipField As String

        ''' <summary>
        ''' Each VectorScaleRangeType becomes a VectorScaleRange element in array order, with no
        ''' enclosing element. A Nothing array writes none.
        ''' </summary>
        Private vectorScaleRangeField() As VectorScaleRangeType

        '''<remarks/>
        Public Property FeatureName() As String
            Get
                Return Me.featureNameField
            End Get
            Set(value As String)
                Me.featureNameField = value
            End Set
        End Property

        '''<remarks/>
        Public Property FeatureNameType() As FeatureNameType
            Get
                Return Me.featureNameTypeField
            End Get
            Set(value As FeatureNameType)
                Me.featureNameTypeField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Filter() As String
            Get
                Return Me.filterField
            End Get
            Set(value As String)
                Me.filterField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("PropertyMapping")> _
        Public Property PropertyMapping() As NameStringPairType()
            Get
                Return Me.propertyMappingField
            End Get
            Set(value As NameStringPairType())
                Me.propertyMappingField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Geometry() As String
            Get
                Return Me.geometryField
            End Get
            Set(value As String)
                Me.geometryField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Url() As String
            Get
                Return Me.urlField
            End Get
            Set(value As String)
                Me.urlField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ToolTip() As String
            Get
                Return Me.toolTipField
            End Get
            Set(value As String)
                Me.toolTipField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("VectorScaleRange")> _
        Public Property VectorScaleRange() As VectorScaleRangeType()
            Get
                Return Me.vectorScaleRangeField
            End Get
            Set(value As VectorScaleRangeType())
                Me.vectorScaleRangeField = value
            End Set
        End Property
    End Class

End Namespace
