' Declares the enumerations that a layer definition uses when it is read or written through XML
' serialization: size contexts, background styles, length units, feature-name kinds, marker shapes
' and an item-choice enumeration. Each enum is marked serializable, and XmlSerializer writes a
' member's name as its XML text by default, so renaming a member changes which XML values are
' accepted.
Imports System.Xml
Imports System.Xml.Serialization

#Disable Warning BC40056 ' 名前空間 'GBoringConv.LayerDefinition' 内の Enum 'ItemChoiceType' に、'GBoringConv.LayerDefinition' 内のそれ以外の Enum で使用されているメンバーが含まれています。
Namespace LayerDefinition
#Enable Warning BC40056 ' 名前空間 'GBoringConv.LayerDefinition' 内の Enum 'ItemChoiceType' に、'GBoringConv.LayerDefinition' 内のそれ以外の Enum で使用されているメンバーが含まれています。

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.SerializableAttribute()>  _
    Public Enum SizeContextType
        MappingUnits
        DeviceUnits
    End Enum

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
     System.SerializableAttribute()> _
   Public Enum BackgroundStyleType
        Transparent
        Opaque
        Ghosted
    End Enum

    ''' <summary>
    ''' Length units range from metric through imperial to points; the member name alone identifies
    ''' the unit in XML.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
     System.SerializableAttribute()> _
   Public Enum LengthUnitType
        Millimeters
        Centimeters
        Meters
        Kilometers
        Inches
        Feet
        Yards
        Miles
        Points
    End Enum

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
     System.SerializableAttribute()> _
   Public Enum FeatureNameType
        FeatureClass
        NamedExtension
    End Enum

    ''' <summary>
    ''' IncludeInSchema:=False keeps this enum out of any generated schema, and its member names
    ''' match the element names Band, Bands and ExplicitColor, the form XmlSerializer expects of an
    ''' enum that records which element an item came from.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
     System.SerializableAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute(IncludeInSchema:=False)> _
    Public Enum ItemChoiceType
        Band
        Bands
        ExplicitColor
    End Enum

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
     System.SerializableAttribute()> _
   Public Enum ShapeType
        Square
        Circle
        Triangle
        Star
        Cross
        X
    End Enum

End Namespace
