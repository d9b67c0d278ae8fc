' Holds site weather and fuel settings as plain objects that
' System.Xml.Serialization.XmlSerializer fills from XML and writes back to XML. Data flows
' top-down. bldgdescSiteWeather owns one header, zones, design and data object. bldgdescSiteFuel
' owns electric, gas, oil and propane objects, and the electric and gas objects each own a
' utility_rate object. Each property only reads or writes its private backing field, so nothing
' here checks, converts or defaults a value. Element names come straight from property names, and
' many optional settings are paired with a Specified flag that decides whether they appear in the
' XML.
Option Strict On

Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports System.Xml
Imports ObjectsVB
Imports BEopt.BEoptCommon
Imports BEopt

#Region "Classes generated from XSD"
<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class bldgdescSiteWeather

    ''' <summary>
    ''' Starts as Nothing and stays Nothing when the XML has no header element. A Nothing child is
    ''' left out on write rather than written as an empty element, so code that reads header must
    ''' test for Nothing first.
    ''' </summary>
    Private headerField As bldgdescSiteWeatherHeader

    ''' <summary>
    ''' Holds the zone labels object. Like the other children, it is Nothing until a caller assigns
    ''' it or the serializer finds a zones element.
    ''' </summary>
    Private zonesField As bldgdescSiteWeatherZones

    ''' <summary>
    ''' Design values live in their own object, so replacing this reference swaps all eleven of them
    ''' at once.
    ''' </summary>
    Private designField As bldgdescSiteWeatherDesign

    ''' <summary>
    ''' Holds the climate summary, including the monthly and daily arrays. Sharing this object
    ''' between two weather objects would make edits through one visible through the other, because
    ''' only the reference is stored.
    ''' </summary>
    Private dataField As bldgdescSiteWeatherData

    ''' <summary>
    ''' No element name is given, so XmlElementAttribute uses the property name with its casing and
    ''' reads and writes an element called header. Renaming the property would stop existing files
    ''' from loading into it. Unqualified form matches the element without a namespace prefix.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property header() As bldgdescSiteWeatherHeader
        Get
            ' Returns the stored reference itself, so a caller that edits the returned object
            ' changes this object's state directly, with no copy in between.
            Return Me.headerField
        End Get
        Set(ByVal value As bldgdescSiteWeatherHeader)
            ' Accepts Nothing, which clears the child so that it is dropped from the next write.
            Me.headerField = value
        End Set
    End Property

    ''' <summary>
    ''' Read and written as an element named zones, in lower case like the property.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property zones() As bldgdescSiteWeatherZones
        Get
            Return Me.zonesField
        End Get
        Set(ByVal value As bldgdescSiteWeatherZones)
            Me.zonesField = value
        End Set
    End Property

    ''' <summary>
    ''' The lower-case property name gives a lower-case design element. The class it holds uses
    ''' capitalised names for its own elements.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property design() As bldgdescSiteWeatherDesign
        Get
            Return Me.designField
        End Get
        Set(ByVal value As bldgdescSiteWeatherDesign)
            Me.designField = value
        End Set
    End Property

    ''' <summary>
    ''' Maps to the data element. Everything inside it is numbers or arrays of numbers.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property data() As bldgdescSiteWeatherData
        Get
            Return Me.dataField
        End Get
        Set(ByVal value As bldgdescSiteWeatherData)
            Me.dataField = value
        End Set
    End Property

End Class

<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class bldgdescSiteWeatherHeader

    ''' <summary>
    ''' Text fields in the header keep whatever string the XML held, with no trimming or validation.
    ''' An absent element gives Nothing, and an empty element such as &lt;City/&gt; gives an empty
    ''' string.
    ''' </summary>
    Private cityField As String

    Private stateField As String

    Private countryField As String

    ''' <summary>
    ''' Stored separately from City, so the two can be set or missing independently.
    ''' </summary>
    Private stationField As String

    ''' <summary>
    ''' Single keeps about seven significant digits. Near 100, the gap between adjacent Single
    ''' values is 2^-17, about 0.0000076, so a coordinate keeps roughly five decimal places and any
    ''' further digits in the XML are rounded on read.
    ''' </summary>
    Private latitudeField As Single

    Private longitudeField As Single

    ''' <summary>
    ''' The numeric header fields have no Specified flag, so a missing element reads back as 0 and
    ''' cannot be told apart from a value that really is 0.
    ''' </summary>
    Private altitudeField As Single

    ''' <summary>
    ''' Stored as a Single rather than an integer, so a fractional value such as 5.5 is kept as it
    ''' is.
    ''' </summary>
    Private timezoneField As Single

    Private dataSourceField As String

    ''' <summary>
    ''' The name is kept as written. Like the other header numbers, this field gets 0 when its
    ''' element is missing.
    ''' </summary>
    Private wSFField As Single

    ''' <summary>
    ''' The header properties use capitalised names, so their XML elements must be City, State,
    ''' Country and so on with exactly that casing. XML names are case-sensitive, and the serializer
    ''' skips an unknown element such as a lower-case city, which leaves the field Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property City() As String
        Get
            Return Me.cityField
        End Get
        Set(ByVal value As String)
            Me.cityField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property State() As String
        Get
            Return Me.stateField
        End Get
        Set(ByVal value As String)
            Me.stateField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Country() As String
        Get
            Return Me.countryField
        End Get
        Set(ByVal value As String)
            Me.countryField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Station() As String
        Get
            Return Me.stationField
        End Get
        Set(ByVal value As String)
            Me.stationField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Latitude() As Single
        Get
            Return Me.latitudeField
        End Get
        Set(ByVal value As Single)
            ' The setter stores any Single it is given. Nothing in this class limits latitude,
            ' longitude or any other header number to a range.
            Me.latitudeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Longitude() As Single
        Get
            Return Me.longitudeField
        End Get
        Set(ByVal value As Single)
            Me.longitudeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Altitude() As Single
        Get
            Return Me.altitudeField
        End Get
        Set(ByVal value As Single)
            Me.altitudeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Timezone() As Single
        Get
            Return Me.timezoneField
        End Get
        Set(ByVal value As Single)
            Me.timezoneField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property DataSource() As String
        Get
            Return Me.dataSourceField
        End Get
        Set(ByVal value As String)
            Me.dataSourceField = value
        End Set
    End Property

    ''' <summary>
    ''' Element name WSF, all capitals, matching the property.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property WSF() As Single
        Get
            Return Me.wSFField
        End Get
        Set(ByVal value As Single)
            Me.wSFField = value
        End Set
    End Property

End Class

<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class bldgdescSiteWeatherZones

    ''' <summary>
    ''' Both zone values are strings, so a label is stored exactly as read, with no parsing into a
    ''' number or letter.
    ''' </summary>
    Private iECCField As String

    ''' <summary>
    ''' An absent BA element leaves this field Nothing, while &lt;BA/&gt; gives an empty string, so
    ''' callers comparing it should handle both cases.
    ''' </summary>
    Private baField As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property IECC() As String
        Get
            Return Me.iECCField
        End Get
        Set(ByVal value As String)
            Me.iECCField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property BA() As String
        Get
            Return Me.baField
        End Get
        Set(ByVal value As String)
            Me.baField = value
        End Set
    End Property

End Class

<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class bldgdescSiteWeatherDesign

    ''' <summary>
    ''' All eleven design values are plain Single fields with no Specified flag. This class
    ''' therefore offers no way to leave one out when writing, and an element missing on read leaves
    ''' 0.
    ''' </summary>
    Private heatingDrybulbField As Single

    Private heatingWindspeedField As Single

    Private coolingDrybulbField As Single

    Private coolingWetbulbField As Single

    ''' <summary>
    ''' The object stores no units. Each number is the value read from the XML, so any conversion is
    ''' up to the code that consumes it.
    ''' </summary>
    Private coolingHumidityRatioField As Single

    Private coolingWindspeedField As Single

    ''' <summary>
    ''' Kept apart from CoolingDrybulb. Nothing here ties or compares the two values.
    ''' </summary>
    Private dehumidDrybulbField As Single

    Private dehumidHumidityRatioField As Single

    Private coolingDirectNormalField As Single

    Private coolingDiffuseHorizontalField As Single

    Private dailyTemperatureRangeField As Single

    ''' <summary>
    ''' Element names in this class follow the capitalised property names, for example
    ''' HeatingDrybulb.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property HeatingDrybulb() As Single
        Get
            Return Me.heatingDrybulbField
        End Get
        Set(ByVal value As Single)
            Me.heatingDrybulbField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property HeatingWindspeed() As Single
        Get
            Return Me.heatingWindspeedField
        End Get
        Set(ByVal value As Single)
            Me.heatingWindspeedField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property CoolingDrybulb() As Single
        Get
            Return Me.coolingDrybulbField
        End Get
        Set(ByVal value As Single)
            Me.coolingDrybulbField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property CoolingWetbulb() As Single
        Get
            Return Me.coolingWetbulbField
        End Get
        Set(ByVal value As Single)
            Me.coolingWetbulbField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property CoolingHumidityRatio() As Single
        Get
            Return Me.coolingHumidityRatioField
        End Get
        Set(ByVal value As Single)
            Me.coolingHumidityRatioField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property CoolingWindspeed() As Single
        Get
            Return Me.coolingWindspeedField
        End Get
        Set(ByVal value As Single)
            Me.coolingWindspeedField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property DehumidDrybulb() As Single
        Get
            Return Me.dehumidDrybulbField
        End Get
        Set(ByVal value As Single)
            Me.dehumidDrybulbField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property DehumidHumidityRatio() As Single
        Get
            Return Me.dehumidHumidityRatioField
        End Get
        Set(ByVal value As Single)
            Me.dehumidHumidityRatioField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property CoolingDirectNormal() As Single
        Get
            Return Me.coolingDirectNormalField
        End Get
        Set(ByVal value As Single)
            Me.coolingDirectNormalField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property CoolingDiffuseHorizontal() As Single
        Get
            Return Me.coolingDiffuseHorizontalField
        End Get
        Set(ByVal value As Single)
            Me.coolingDiffuseHorizontalField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property DailyTemperatureRange() As Single
        Get
            Return Me.dailyTemperatureRangeField
        End Get
        Set(ByVal value As Single)
            Me.dailyTemperatureRangeField = value
        End Set
    End Property

End Class

<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class bldgdescSiteWeatherData

    ''' <summary>
    ''' The scalar climate figures below are Singles without Specified flags, so each one is written
    ''' on save and defaults to 0 when it is absent on load.
    ''' </summary>
    Private annualClearnessField As Single

    Private summerClearnessField As Single

    Private winterClearnessField As Single

    ''' <summary>
    ''' The average, minimum and maximum are stored independently. Nothing enforces that the minimum
    ''' is at most the average or that the average is at most the maximum.
    ''' </summary>
    Private annualAvgDrybulbField As Single

    Private annualMinDrybulbField As Single

    Private annualMaxDrybulbField As Single

    Private annualAvgWindspeedField As Single

    ''' <summary>
    ''' Names such as CDD50F are used unchanged as element names. The digits and the trailing letter
    ''' are part of the name, and the XML must spell them identically.
    ''' </summary>
    Private cDD50FField As Single

    Private cDD65FField As Single

    Private hDD50FField As Single

    ''' <summary>
    ''' HDD64F, HDD65F and HDD66F are three unrelated fields as far as this class goes. Setting one
    ''' does not update the others.
    ''' </summary>
    Private hDD64FField As Single

    Private hDD65FField As Single

    Private hDD66FField As Single

    ''' <summary>
    ''' Starts as Nothing. If the XML has no MonthlyAvgDrybulbs wrapper it stays Nothing, while an
    ''' empty wrapper gives a zero-length array, so check for both before indexing.
    ''' </summary>
    Private monthlyAvgDrybulbsField() As Single

    Private monthlyAvgDailyHighDrybulbsField() As Single

    Private monthlyAvgDailyLowDrybulbsField() As Single

    ''' <summary>
    ''' The same Nothing-or-empty cases apply to the three daily arrays, and their lengths come only
    ''' from the XML.
    ''' </summary>
    Private dailyAvgDrybulbsField() As Single

    Private dailyMaxDrybulbsField() As Single

    Private dailyMinDrybulbsField() As Single

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property AnnualClearness() As Single
        Get
            Return Me.annualClearnessField
        End Get
        Set(ByVal value As Single)
            Me.annualClearnessField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property SummerClearness() As Single
        Get
            Return Me.summerClearnessField
        End Get
        Set(ByVal value As Single)
            Me.summerClearnessField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property WinterClearness() As Single
        Get
            Return Me.winterClearnessField
        End Get
        Set(ByVal value As Single)
            Me.winterClearnessField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property AnnualAvgDrybulb() As Single
        Get
            Return Me.annualAvgDrybulbField
        End Get
        Set(ByVal value As Single)
            Me.annualAvgDrybulbField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property AnnualMinDrybulb() As Single
        Get
            Return Me.annualMinDrybulbField
        End Get
        Set(ByVal value As Single)
            Me.annualMinDrybulbField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property AnnualMaxDrybulb() As Single
        Get
            Return Me.annualMaxDrybulbField
        End Get
        Set(ByVal value As Single)
            Me.annualMaxDrybulbField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property AnnualAvgWindspeed() As Single
        Get
            Return Me.annualAvgWindspeedField
        End Get
        Set(ByVal value As Single)
            Me.annualAvgWindspeedField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property CDD50F() As Single
        Get
            Return Me.cDD50FField
        End Get
        Set(ByVal value As Single)
            Me.cDD50FField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property CDD65F() As Single
        Get
            Return Me.cDD65FField
        End Get
        Set(ByVal value As Single)
            Me.cDD65FField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property HDD50F() As Single
        Get
            Return Me.hDD50FField
        End Get
        Set(ByVal value As Single)
            Me.hDD50FField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property HDD64F() As Single
        Get
            Return Me.hDD64FField
        End Get
        Set(ByVal value As Single)
            Me.hDD64FField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property HDD65F() As Single
        Get
            Return Me.hDD65FField
        End Get
        Set(ByVal value As Single)
            Me.hDD65FField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property HDD66F() As Single
        Get
            Return Me.hDD66FField
        End Get
        Set(ByVal value As Single)
            Me.hDD66FField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlArrayAttribute writes a wrapper element named after the property, and
    ''' XmlArrayItemAttribute writes each value as a child month element. For example, an array of
    ''' three values becomes one MonthlyAvgDrybulbs element containing three month elements. Nothing
    ''' here fixes the length at twelve. On read, the array gets one entry per month element, in
    ''' document order, with index 0 holding the first.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), _
     System.Xml.Serialization.XmlArrayItemAttribute("month", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=False)> _
    Public Property MonthlyAvgDrybulbs() As Single()
        Get
            ' Returns the stored array, not a copy, so assigning to element 0 of the result
            ' changes this object's first monthly value.
            Return Me.monthlyAvgDrybulbsField
        End Get
        Set(ByVal value As Single())
            ' Stores the caller's array reference, so later edits the caller makes to that array
            ' also show up here.
            Me.monthlyAvgDrybulbsField = value
        End Set
    End Property

    ''' <summary>
    ''' Serialized the same way, with its own wrapper name and month children. The three monthly
    ''' arrays may have different lengths because each is read separately.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), _
     System.Xml.Serialization.XmlArrayItemAttribute("month", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=False)> _
    Public Property MonthlyAvgDailyHighDrybulbs() As Single()
        Get
            Return Me.monthlyAvgDailyHighDrybulbsField
        End Get
        Set(ByVal value As Single())
            Me.monthlyAvgDailyHighDrybulbsField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), _
     System.Xml.Serialization.XmlArrayItemAttribute("month", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=False)> _
    Public Property MonthlyAvgDailyLowDrybulbs() As Single()
        Get
            Return Me.monthlyAvgDailyLowDrybulbsField
        End Get
        Set(ByVal value As Single())
            Me.monthlyAvgDailyLowDrybulbsField = value
        End Set
    End Property

    ''' <summary>
    ''' Same pattern with day child elements. The array's length is however many day elements were
    ''' read, so code that expects one entry per day of the year must check Length rather than
    ''' assume it.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), _
     System.Xml.Serialization.XmlArrayItemAttribute("day", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=False)> _
    Public Property DailyAvgDrybulbs() As Single()
        Get
            Return Me.dailyAvgDrybulbsField
        End Get
        Set(ByVal value As Single())
            Me.dailyAvgDrybulbsField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), _
     System.Xml.Serialization.XmlArrayItemAttribute("day", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=False)> _
    Public Property DailyMaxDrybulbs() As Single()
        Get
            Return Me.dailyMaxDrybulbsField
        End Get
        Set(ByVal value As Single())
            Me.dailyMaxDrybulbsField = value
        End Set
    End Property

    ''' <summary>
    ''' Paired with DailyMaxDrybulbs by name only. The two arrays are read independently and may
    ''' differ in length.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), _
     System.Xml.Serialization.XmlArrayItemAttribute("day", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=False)> _
    Public Property DailyMinDrybulbs() As Single()
        Get
            Return Me.dailyMinDrybulbsField
        End Get
        Set(ByVal value As Single())
            Me.dailyMinDrybulbsField = value
        End Set
    End Property

End Class

<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class bldgdescSiteFuel

    ''' <summary>
    ''' Each fuel child is its own object and stays Nothing when its element is absent. For example,
    ''' a file with only an electric element leaves gas, oil and propane as Nothing.
    ''' </summary>
    Private electricField As bldgdescSiteFuelElectric

    Private gasField As bldgdescSiteFuelGas

    ''' <summary>
    ''' Held only as a reference. This class reads or writes nothing inside it.
    ''' </summary>
    Private oilField As bldgdescSiteFuelOil

    Private propaneField As bldgdescSiteFuelPropane

    ''' <summary>
    ''' Lower-case property names give lower-case elements: electric, gas, oil and propane.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property electric() As bldgdescSiteFuelElectric
        Get
            Return Me.electricField
        End Get
        Set(ByVal value As bldgdescSiteFuelElectric)
            Me.electricField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property gas() As bldgdescSiteFuelGas
        Get
            Return Me.gasField
        End Get
        Set(ByVal value As bldgdescSiteFuelGas)
            Me.gasField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property oil() As bldgdescSiteFuelOil
        Get
            Return Me.oilField
        End Get
        Set(ByVal value As bldgdescSiteFuelOil)
            Me.oilField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property propane() As bldgdescSiteFuelPropane
        Get
            Return Me.propaneField
        End Get
        Set(ByVal value As bldgdescSiteFuelPropane)
            Me.propaneField = value
        End Set
    End Property

End Class

<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class bldgdescSiteFuelElectric

    ''' <summary>
    ''' The nested rate object is Nothing until it is set or read, and it is left out of the XML
    ''' while it is Nothing.
    ''' </summary>
    Private utility_rateField As bldgdescSiteFuelElectricUtility_rate

    ''' <summary>
    ''' The Single alone cannot show whether a value was given, so source_site_ratioFieldSpecified
    ''' records that. The two start at 0 and False.
    ''' </summary>
    Private source_site_ratioField As Single

    Private source_site_ratioFieldSpecified As Boolean

    Private co2e_factorField As Single

    Private co2e_factorFieldSpecified As Boolean

    ''' <summary>
    ''' This string also has a Specified flag, so a non-Nothing co2e_file is still left out of the
    ''' XML while co2e_fileSpecified is False.
    ''' </summary>
    Private co2e_fileField As String

    Private co2e_fileFieldSpecified As Boolean

    ''' <summary>
    ''' Holds a list of file names. It is Nothing when the avoided_cost_files wrapper is absent and
    ''' empty when the wrapper has no children.
    ''' </summary>
    Private avoided_cost_filesField() As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property utility_rate() As bldgdescSiteFuelElectricUtility_rate
        Get
            Return Me.utility_rateField
        End Get
        Set(ByVal value As bldgdescSiteFuelElectricUtility_rate)
            Me.utility_rateField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property source_site_ratio() As Single
        Get
            Return Me.source_site_ratioField
        End Get
        Set(ByVal value As Single)
            Me.source_site_ratioField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlIgnoreAttribute keeps the flag itself out of the XML. The serializer links it to
    ''' source_site_ratio through the name-plus-Specified convention. On write, False omits
    ''' source_site_ratio even when it is nonzero. On read, the flag becomes True when the element
    ''' is present. For example, a ratio of 3.15 with the flag False is not written, and reading
    ''' that file back gives 0 and False.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property source_site_ratioSpecified() As Boolean
        Get
            Return Me.source_site_ratioFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            ' A caller that sets source_site_ratio must also set this flag to True, or the value
            ' is dropped on the next write.
            Me.source_site_ratioFieldSpecified = value
        End Set
    End Property

    ''' <summary>
    ''' Follows the same optional pattern as source_site_ratio. Its flag is the co2e_factorSpecified
    ''' property below.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property co2e_factor() As Single
        Get
            Return Me.co2e_factorField
        End Get
        Set(ByVal value As Single)
            Me.co2e_factorField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property co2e_factorSpecified() As Boolean
        Get
            Return Me.co2e_factorFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.co2e_factorFieldSpecified = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property co2e_file() As String
        Get
            Return Me.co2e_fileField
        End Get
        Set(ByVal value As String)
            Me.co2e_fileField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property co2e_fileSpecified() As Boolean
        Get
            Return Me.co2e_fileFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.co2e_fileFieldSpecified = value
        End Set
    End Property

    ''' <summary>
    ''' Writes an avoided_cost_files wrapper with one avoided_cost_file child per string, in array
    ''' order. IsNullable False means no item is written with an xsi:nil marker.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), _
     System.Xml.Serialization.XmlArrayItemAttribute("avoided_cost_file", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=False)> _
    Public Property avoided_cost_files() As String()
        Get
            Return Me.avoided_cost_filesField
        End Get
        Set(ByVal value As String())
            Me.avoided_cost_filesField = value
        End Set
    End Property

End Class

<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class bldgdescSiteFuelElectricUtility_rate

    ''' <summary>
    ''' A plain string with no Specified flag. It is written when set and omitted only while it is
    ''' Nothing.
    ''' </summary>
    Private urdb_filenameField As String

    ''' <summary>
    ''' From here on, each rate setting pairs a value with a Specified Boolean. All the flags start
    ''' False, so a newly built object writes none of these settings until callers turn their flags
    ''' on.
    ''' </summary>
    Private flat_rateField As Single

    Private flat_rateFieldSpecified As Boolean

    Private fixed_monthly_chargeField As Single

    Private fixed_monthly_chargeFieldSpecified As Boolean

    ''' <summary>
    ''' Until it is set, this field holds the default of its type. The flag is what tells an unset
    ''' choice apart from a chosen value that happens to equal that default.
    ''' </summary>
    Private pv_production_typeField As bldgdescSiteFuelElectricUtility_ratePv_production_type

    Private pv_production_typeFieldSpecified As Boolean

    Private net_metering_excess_sellback_typeField As bldgdescSiteFuelElectricUtility_rateNet_metering_excess_sellback_type

    Private net_metering_excess_sellback_typeFieldSpecified As Boolean

    ''' <summary>
    ''' The sellback rate and the feed-in value below are independent fields. Nothing here checks
    ''' that they agree with the chosen net_metering_excess_sellback_type.
    ''' </summary>
    Private net_metering_user_excess_sellback_rateField As Single

    Private net_metering_user_excess_sellback_rateFieldSpecified As Boolean

    Private feed_in_tariff_hourly_valueField As Single

    Private feed_in_tariff_hourly_valueFieldSpecified As Boolean

    ''' <summary>
    ''' There are two separate fee fields, one flat and one per_kw by name. Each has its own flag,
    ''' so either, both or neither may be written.
    ''' </summary>
    Private pv_grid_connection_feeField As Single

    Private pv_grid_connection_feeFieldSpecified As Boolean

    Private pv_grid_connection_fee_per_kwField As Single

    Private pv_grid_connection_fee_per_kwFieldSpecified As Boolean

    ''' <summary>
    ''' A negative or zero value is stored unchanged. The flag, not the number, decides whether it
    ''' is written.
    ''' </summary>
    Private fuel_escalation_rate_realField As Single

    Private fuel_escalation_rate_realFieldSpecified As Boolean

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property urdb_filename() As String
        Get
            Return Me.urdb_filenameField
        End Get
        Set(ByVal value As String)
            Me.urdb_filenameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property flat_rate() As Single
        Get
            Return Me.flat_rateField
        End Get
        Set(ByVal value As Single)
            Me.flat_rateField = value
        End Set
    End Property

    ''' <summary>
    ''' For example, setting flat_rate to 0.12 without setting flat_rateSpecified to True produces
    ''' XML with no flat_rate element. Reading that XML back returns 0 with the flag False.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property flat_rateSpecified() As Boolean
        Get
            Return Me.flat_rateFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.flat_rateFieldSpecified = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property fixed_monthly_charge() As Single
        Get
            Return Me.fixed_monthly_chargeField
        End Get
        Set(ByVal value As Single)
            Me.fixed_monthly_chargeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property fixed_monthly_chargeSpecified() As Boolean
        Get
            Return Me.fixed_monthly_chargeFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.fixed_monthly_chargeFieldSpecified = value
        End Set
    End Property

    ''' <summary>
    ''' The element is named pv_production_type and holds the value's XML form. Its flag follows the
    ''' same convention as the numeric settings.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property pv_production_type() As bldgdescSiteFuelElectricUtility_ratePv_production_type
        Get
            Return Me.pv_production_typeField
        End Get
        Set(ByVal value As bldgdescSiteFuelElectricUtility_ratePv_production_type)
            Me.pv_production_typeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property pv_production_typeSpecified() As Boolean
        Get
            Return Me.pv_production_typeFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.pv_production_typeFieldSpecified = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property net_metering_excess_sellback_type() As bldgdescSiteFuelElectricUtility_rateNet_metering_excess_sellback_type
        Get
            Return Me.net_metering_excess_sellback_typeField
        End Get
        Set(ByVal value As bldgdescSiteFuelElectricUtility_rateNet_metering_excess_sellback_type)
            Me.net_metering_excess_sellback_typeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property net_metering_excess_sellback_typeSpecified() As Boolean
        Get
            Return Me.net_metering_excess_sellback_typeFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.net_metering_excess_sellback_typeFieldSpecified = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property net_metering_user_excess_sellback_rate() As Single
        Get
            Return Me.net_metering_user_excess_sellback_rateField
        End Get
        Set(ByVal value As Single)
            Me.net_metering_user_excess_sellback_rateField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property net_metering_user_excess_sellback_rateSpecified() As Boolean
        Get
            Return Me.net_metering_user_excess_sellback_rateFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.net_metering_user_excess_sellback_rateFieldSpecified = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property feed_in_tariff_hourly_value() As Single
        Get
            Return Me.feed_in_tariff_hourly_valueField
        End Get
        Set(ByVal value As Single)
            Me.feed_in_tariff_hourly_valueField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property feed_in_tariff_hourly_valueSpecified() As Boolean
        Get
            Return Me.feed_in_tariff_hourly_valueFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.feed_in_tariff_hourly_valueFieldSpecified = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property pv_grid_connection_fee() As Single
        Get
            Return Me.pv_grid_connection_feeField
        End Get
        Set(ByVal value As Single)
            Me.pv_grid_connection_feeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property pv_grid_connection_feeSpecified() As Boolean
        Get
            Return Me.pv_grid_connection_feeFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.pv_grid_connection_feeFieldSpecified = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property pv_grid_connection_fee_per_kw() As Single
        Get
            Return Me.pv_grid_connection_fee_per_kwField
        End Get
        Set(ByVal value As Single)
            Me.pv_grid_connection_fee_per_kwField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property pv_grid_connection_fee_per_kwSpecified() As Boolean
        Get
            Return Me.pv_grid_connection_fee_per_kwFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.pv_grid_connection_fee_per_kwFieldSpecified = value
        End Set
    End Property

    ''' <summary>
    ''' Like the other optional settings, this value is written only while
    ''' fuel_escalation_rate_realSpecified is True.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property fuel_escalation_rate_real() As Single
        Get
            Return Me.fuel_escalation_rate_realField
        End Get
        Set(ByVal value As Single)
            Me.fuel_escalation_rate_realField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property fuel_escalation_rate_realSpecified() As Boolean
        Get
            Return Me.fuel_escalation_rate_realFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.fuel_escalation_rate_realFieldSpecified = value
        End Set
    End Property

End Class

<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class bldgdescSiteFuelGas

    ''' <summary>
    ''' The gas class repeats the electric pattern for source_site_ratio and co2e_factor but has no
    ''' co2e_file member, so the serializer skips a co2e_file element found under gas.
    ''' </summary>
    Private utility_rateField As bldgdescSiteFuelGasUtility_rate

    Private source_site_ratioField As Single

    ''' <summary>
    ''' Same rule as the electric flag: set it to True along with the ratio, or the ratio is not
    ''' written.
    ''' </summary>
    Private source_site_ratioFieldSpecified As Boolean

    Private co2e_factorField As Single

    Private co2e_factorFieldSpecified As Boolean

    ''' <summary>
    ''' Serialized like the electric list, as an avoided_cost_files wrapper with avoided_cost_file
    ''' items.
    ''' </summary>
    Private avoided_cost_filesField() As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property utility_rate() As bldgdescSiteFuelGasUtility_rate
        Get
            Return Me.utility_rateField
        End Get
        Set(ByVal value As bldgdescSiteFuelGasUtility_rate)
            Me.utility_rateField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property source_site_ratio() As Single
        Get
            Return Me.source_site_ratioField
        End Get
        Set(ByVal value As Single)
            Me.source_site_ratioField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property source_site_ratioSpecified() As Boolean
        Get
            Return Me.source_site_ratioFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.source_site_ratioFieldSpecified = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property co2e_factor() As Single
        Get
            Return Me.co2e_factorField
        End Get
        Set(ByVal value As Single)
            Me.co2e_factorField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property co2e_factorSpecified() As Boolean
        Get
            Return Me.co2e_factorFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.co2e_factorFieldSpecified = value
        End Set
    End Property

    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), _
     System.Xml.Serialization.XmlArrayItemAttribute("avoided_cost_file", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=False)> _
    Public Property avoided_cost_files() As String()
        Get
            Return Me.avoided_cost_filesField
        End Get
        Set(ByVal value As String())
            Me.avoided_cost_filesField = value
        End Set
    End Property

End Class

<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class bldgdescSiteFuelGasUtility_rate

    ''' <summary>
    ''' Unlike the electric rate class, these three numbers have no Specified flags. This class
    ''' gives no way to omit them on write, and an absent element reads back as 0, so a zero rate
    ''' and a missing one look the same.
    ''' </summary>
    Private flat_rateField As Single

    Private fixed_monthly_chargeField As Single

    ''' <summary>
    ''' Stored as given, sign included. No range check is made here.
    ''' </summary>
    Private fuel_escalation_rate_realField As Single

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property flat_rate() As Single
        Get
            Return Me.flat_rateField
        End Get
        Set(ByVal value As Single)
            Me.flat_rateField = value
        End Set
    End Property

    ''' <summary>
    ''' Kept separate from flat_rate. Nothing here combines the two into a bill.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property fixed_monthly_charge() As Single
        Get
            Return Me.fixed_monthly_chargeField
        End Get
        Set(ByVal value As Single)
            Me.fixed_monthly_chargeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property fuel_escalation_rate_real() As Single
        Get
            Return Me.fuel_escalation_rate_realField
        End Get
        Set(ByVal value As Single)
            Me.fuel_escalation_rate_realField = value
        End Set
    End Property

End Class

#End Region
