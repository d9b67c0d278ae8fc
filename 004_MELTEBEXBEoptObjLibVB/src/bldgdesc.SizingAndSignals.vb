' These classes and enums describe parts of a building for XML serialization: which facades have
' attached walls, the height of a story, demand-response signal settings and heating and cooling
' sizing. Each class only stores private fields behind public properties, and the attributes tell
' XmlSerializer how to map each property: as an element with no namespace prefix, or as an
' attribute. The sizing class pairs each value with a Boolean Specified property. XmlSerializer
' checks that flag before writing the value and sets it when the element is read. The enums limit
' values to named choices, which are written to XML by member name.
Option Strict Off
Option Explicit On

'''<summary>
'''A class to identify if a building has any attached walls.
'''</summary>
<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlType(AnonymousType:=True)> _
Partial Public Class bldgdescGeometryHas_attached_walls

    ''' <summary>
    ''' All three facade flags start as False, and each is always written because no Specified flag
    ''' controls it, so a missing wall appears in the XML as false rather than being left out.
    ''' </summary>
    Private left_facadeField As Boolean

    Private right_facadeField As Boolean

    Private back_facadeField As Boolean
    
    ''' <summary>
    ''' XmlSerializer needs a public parameterless constructor to build instances while reading;
    ''' this one only calls the base constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

	<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
	Public Property left_facade() As Boolean
		Get
			Return Me.left_facadeField
		End Get
		Set(ByVal value As Boolean)
			Me.left_facadeField = value
		End Set
	End Property
	
	<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
	Public Property right_facade() As Boolean
		Get
			Return Me.right_facadeField
		End Get
		Set(ByVal value As Boolean)
			Me.right_facadeField = value
		End Set
	End Property
	
	<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
	Public Property back_facade() As Boolean
		Get
			Return Me.back_facadeField
		End Get
		Set(ByVal value As Boolean)
			Me.back_facadeField = value
		End Set
	End Property
End Class

'''<summary>
'''A class to define a Story in a building
'''</summary>
<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlType(AnonymousType:=True)> _
Partial Public Class bldgdescGeometryStory

    ''' <summary>
    ''' A Single that is never set stays 0, so a story read without a height attribute ends up with
    ''' height 0.
    ''' </summary>
    Private heightField As Single

	''' <summary>
	''' The height of the Story
	''' </summary>
	<System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property height() As Single
        Get
            Return Me.heightField
        End Get
        Set(ByVal value As Single)
            Me.heightField = value
        End Set
    End Property
End Class

<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlType(AnonymousType:=True)> _
partial Public Class bldgdescSiteDr_signals
	
	''' <summary>
	''' An enum field starts at its first member, so an unset signal type is daily_avg_outdoor_temps
	''' and is still written, since no Specified flag guards it.
	''' </summary>
	Private signal_typeField As bldgdescSiteDr_signalsSignal_type
	
	''' <summary>
	''' The count is kept as text because XmlSerializer maps the schema type integer to String;
	''' callers must parse it themselves to get a number.
	''' </summary>
	Private num_event_daysField As String
	
	''' <summary>
	''' An unset value defaults to weekdays_only, the first enum member.
	''' </summary>
	Private day_typesField As bldgdescSiteDr_signalsDay_types
	
	<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
	Public Property signal_type() As bldgdescSiteDr_signalsSignal_type
		Get
			Return Me.signal_typeField
		End Get
		Set(ByVal value As bldgdescSiteDr_signalsSignal_type)
			Me.signal_typeField = value
		End Set
	End Property
	
	<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="integer")> _
	Public Property num_event_days() As String
		Get
			Return Me.num_event_daysField
		End Get
		Set(ByVal value As String)
			Me.num_event_daysField = value
		End Set
	End Property
	
	<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
	Public Property day_types() As bldgdescSiteDr_signalsDay_types
		Get
			Return Me.day_typesField
		End Get
		Set(ByVal value As bldgdescSiteDr_signalsDay_types)
			Me.day_typesField = value
		End Set
	End Property
End Class

<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlType(AnonymousType:=True)> _
Partial Public Class bldgdescSizing
	
	Private heatingSizeMethodField As bldgdescSizingHeatingSizeMethod
	
	''' <summary>
	''' When this flag is False, XmlSerializer leaves HeatingSizeMethod out of the output. For
	''' example, setting HeatingSizeMethod to autosize without setting this flag to True writes no
	''' heating method at all.
	''' </summary>
	Private heatingSizeMethodFieldSpecified As Boolean
	
	''' <summary>
	''' The fixed capacity has its own flag, so it can be written or left out independently of the
	''' sizing method. Nothing in this class requires the capacity to match the method.
	''' </summary>
	Private fixedHeatingCapacityField As Single
	
    Private fixedHeatingCapacityFieldSpecified As Boolean
	
	Private coolingSizeMethodField As bldgdescSizingCoolingSizeMethod
	
	Private coolingSizeMethodFieldSpecified As Boolean
	
	Private fixedCoolingCapacityField As Single
	
	Private fixedCoolingCapacityFieldSpecified As Boolean
	
	<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
	Public Property HeatingSizeMethod() As bldgdescSizingHeatingSizeMethod
		Get
			Return Me.heatingSizeMethodField
		End Get
		Set(ByVal value As bldgdescSizingHeatingSizeMethod)
			Me.heatingSizeMethodField = value
		End Set
	End Property
	
	''' <summary>
	''' XmlIgnore keeps the flag itself out of the XML; it only steers whether the paired element is
	''' written.
	''' </summary>
	<System.Xml.Serialization.XmlIgnoreAttribute()> _
	Public Property HeatingSizeMethodSpecified() As Boolean
		Get
			Return Me.heatingSizeMethodFieldSpecified
		End Get
		Set(ByVal value As Boolean)
			Me.heatingSizeMethodFieldSpecified = value
		End Set
	End Property
	
	''' <summary>
	''' This value is written only when FixedHeatingCapacitySpecified is True. Otherwise the element
	''' is dropped even if this holds a nonzero number.
	''' </summary>
	<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
	Public Property FixedHeatingCapacity() As Single
		Get
			Return Me.fixedHeatingCapacityField
		End Get
		Set(ByVal value As Single)
			Me.fixedHeatingCapacityField = value
		End Set
	End Property
	
	<System.Xml.Serialization.XmlIgnoreAttribute()> _
	Public Property FixedHeatingCapacitySpecified() As Boolean
		Get
			Return Me.fixedHeatingCapacityFieldSpecified
		End Get
		Set(ByVal value As Boolean)
			Me.fixedHeatingCapacityFieldSpecified = value
		End Set
	End Property
	
	''' <summary>
	''' The cooling members follow the same value-plus-flag pattern as heating. Reading an XML file
	''' with no cooling method leaves this at fixed with its flag False.
	''' </summary>
	<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
	Public Property CoolingSizeMethod() As bldgdescSizingCoolingSizeMethod
		Get
			Return Me.coolingSizeMethodField
		End Get
		Set(ByVal value As bldgdescSizingCoolingSizeMethod)
			Me.coolingSizeMethodField = value
		End Set
	End Property
	
	<System.Xml.Serialization.XmlIgnoreAttribute()> _
	Public Property CoolingSizeMethodSpecified() As Boolean
		Get
			Return Me.coolingSizeMethodFieldSpecified
		End Get
		Set(ByVal value As Boolean)
			Me.coolingSizeMethodFieldSpecified = value
		End Set
	End Property
	
	''' <summary>
	''' This value is written only when FixedCoolingCapacitySpecified is True.
	''' </summary>
	<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
	Public Property FixedCoolingCapacity() As Single
		Get
			Return Me.fixedCoolingCapacityField
		End Get
		Set(ByVal value As Single)
			Me.fixedCoolingCapacityField = value
		End Set
	End Property
	
	<System.Xml.Serialization.XmlIgnoreAttribute()> _
	Public Property FixedCoolingCapacitySpecified() As Boolean
		Get
			Return Me.fixedCoolingCapacityFieldSpecified
		End Get
		Set(ByVal value As Boolean)
			Me.fixedCoolingCapacityFieldSpecified = value
		End Set
	End Property
End Class

''' <summary>
''' Member names are written to the XML as they stand, so renaming a member changes the accepted
''' text and breaks existing files.
''' </summary>
<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Xml.Serialization.XmlType(AnonymousType:=True)> _
Public Enum bldgdescSiteDr_signalsSignal_type

	daily_avg_outdoor_temps
	
	daily_max_outdoor_temps
	
    daily_avg_tdv

	daily_max_tdv
End Enum

<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Xml.Serialization.XmlType(AnonymousType:=True)> _
Public Enum bldgdescSiteDr_signalsDay_types

	weekdays_only
	
	weekends_only
	
	all_days
End Enum

<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Xml.Serialization.XmlType(AnonymousType:=True)> _
Public Enum bldgdescSizingHeatingSizeMethod

	''' <summary>
	''' Because fixed is the first member, an unset heating method holds fixed, but it is not
	''' written unless its Specified flag is True.
	''' </summary>
	fixed
	
	autosize
End Enum

<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Xml.Serialization.XmlType(AnonymousType:=True)> _
Public Enum bldgdescSizingCoolingSizeMethod

	fixed
	
	autosize
End Enum

<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
Public Enum RoofTypeItemType
	
	gable
	
	hip
	
	''' <summary>
	''' The XmlEnum attribute maps an empty element text to Item, so an empty roof type reads as
	''' Item instead of failing.
	''' </summary>
	<System.Xml.Serialization.XmlEnumAttribute("")> _
	Item
End Enum

<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
Public Enum RoofStructureItemType
	
	trusscantilever
	
	rafter
	
	''' <summary>
	''' As with the roof type, an empty element text reads as Item, and Item is written back as an
	''' empty element.
	''' </summary>
	<System.Xml.Serialization.XmlEnumAttribute("")> _
	Item
End Enum
