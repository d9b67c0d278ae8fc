'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class bldgdescSiteFuelOil

    ''' <summary>
    ''' Holds the nested rate block. When it is Nothing, the serializer writes no utility_rate
    ''' element. Reading a document that has no such element also leaves it Nothing, so callers must
    ''' check it before reading its members.
    ''' </summary>
    Private utility_rateField As bldgdescSiteFuelOilUtility_rate

    ''' <summary>
    ''' The ratio is a Single that starts at 0. Its value reaches the XML only while
    ''' source_site_ratioFieldSpecified is True, so setting the ratio alone does not write it.
    ''' </summary>
    Private source_site_ratioField As Single

    ''' <summary>
    ''' Backing flag for the XmlSerializer Specified convention. It is set to True when the
    ''' serializer reads a source_site_ratio element. Without it, a real 0 could not be told apart
    ''' from a missing value.
    ''' </summary>
    Private source_site_ratioFieldSpecified As Boolean

    ''' <summary>
    ''' For example, co2e_factor set to 0.5 with co2e_factorSpecified left False serializes with no
    ''' co2e_factor element. Reading that output back yields 0 with the flag False.
    ''' </summary>
    Private co2e_factorField As Single

    ''' <summary>
    ''' Presence flag paired with co2e_factor. The property setter does not touch it, so code that
    ''' assigns co2e_factor must set this flag itself for the value to be written.
    ''' </summary>
    Private co2e_factorFieldSpecified As Boolean

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property utility_rate() As bldgdescSiteFuelOilUtility_rate
        Get
            Return Me.utility_rateField
        End Get
        Set(ByVal value As bldgdescSiteFuelOilUtility_rate)
            Me.utility_rateField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property source_site_ratio() As Single
        Get
            Return Me.source_site_ratioField
        End Get
        Set(ByVal value As Single)
            Me.source_site_ratioField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property source_site_ratioSpecified() As Boolean
        Get
            ' XmlIgnore keeps the flag out of the XML. The serializer reads this getter when
            ' writing and calls the setter with True when it reads the matching element.
            Return Me.source_site_ratioFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            ' A caller may set this to False to drop a ratio that is still stored. The value field
            ' keeps its number, so setting the flag back to True writes it again.
            Me.source_site_ratioFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property co2e_factor() As Single
        Get
            Return Me.co2e_factorField
        End Get
        Set(ByVal value As Single)
            Me.co2e_factorField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property co2e_factorSpecified() As Boolean
        Get
            Return Me.co2e_factorFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.co2e_factorFieldSpecified = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class bldgdescSiteFuelOilUtility_rate

    ''' <summary>
    ''' The three rate values have no Specified flags, so each one is written on every
    ''' serialization. A value of 0 stands for both an unset rate and a zero rate.
    ''' </summary>
    Private flat_rateField As Single

    Private fixed_monthly_chargeField As Single

    ''' <summary>
    ''' Read and written as a plain Single. This class does no range check, so negative or
    ''' fractional values pass through unchanged.
    ''' </summary>
    Private fuel_escalation_rate_realField As Single

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property flat_rate() As Single
        Get
            Return Me.flat_rateField
        End Get
        Set(ByVal value As Single)
            Me.flat_rateField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property fixed_monthly_charge() As Single
        Get
            Return Me.fixed_monthly_chargeField
        End Get
        Set(ByVal value As Single)
            Me.fixed_monthly_chargeField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property fuel_escalation_rate_real() As Single
        Get
            Return Me.fuel_escalation_rate_realField
        End Get
        Set(ByVal value As Single)
            Me.fuel_escalation_rate_realField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class bldgdescSiteFuelPropane

    ''' <summary>
    ''' Same layout as the fuel oil class, but typed to its own rate class. The two rate blocks are
    ''' not interchangeable: moving values between them means copying field by field.
    ''' </summary>
    Private utility_rateField As bldgdescSiteFuelPropaneUtility_rate

    Private source_site_ratioField As Single

    ''' <summary>
    ''' Works as in the fuel oil class: True after a read finds source_site_ratio, and it must be
    ''' True for the ratio to be written.
    ''' </summary>
    Private source_site_ratioFieldSpecified As Boolean

    Private co2e_factorField As Single

    ''' <summary>
    ''' co2e_factor for this fuel is written only while this flag is True. A stored factor with the
    ''' flag False is silently dropped from the output.
    ''' </summary>
    Private co2e_factorFieldSpecified As Boolean

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property utility_rate() As bldgdescSiteFuelPropaneUtility_rate
        Get
            Return Me.utility_rateField
        End Get
        Set(ByVal value As bldgdescSiteFuelPropaneUtility_rate)
            Me.utility_rateField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property source_site_ratio() As Single
        Get
            Return Me.source_site_ratioField
        End Get
        Set(ByVal value As Single)
            Me.source_site_ratioField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property source_site_ratioSpecified() As Boolean
        Get
            Return Me.source_site_ratioFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.source_site_ratioFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property co2e_factor() As Single
        Get
            Return Me.co2e_factorField
        End Get
        Set(ByVal value As Single)
            Me.co2e_factorField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property co2e_factorSpecified() As Boolean
        Get
            Return Me.co2e_factorFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.co2e_factorFieldSpecified = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class bldgdescSiteFuelPropaneUtility_rate

    ''' <summary>
    ''' Mirrors the fuel oil rate fields one for one. The two classes share no base type, so an edit
    ''' to one leaves the other as it was.
    ''' </summary>
    Private flat_rateField As Single

    Private fixed_monthly_chargeField As Single

    ''' <summary>
    ''' Like the other rate fields, this has no presence flag. A document that omits it deserializes
    ''' to 0, not to a missing marker.
    ''' </summary>
    Private fuel_escalation_rate_realField As Single

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property flat_rate() As Single
        Get
            Return Me.flat_rateField
        End Get
        Set(ByVal value As Single)
            Me.flat_rateField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property fixed_monthly_charge() As Single
        Get
            Return Me.fixed_monthly_chargeField
        End Get
        Set(ByVal value As Single)
            Me.fixed_monthly_chargeField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property fuel_escalation_rate_real() As Single
        Get
            Return Me.fuel_escalation_rate_realField
        End Get
        Set(ByVal value As Single)
            Me.fuel_escalation_rate_realField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class bldgdescSimulation

    ''' <summary>
    ''' Month and day are mapped from the schema integer type onto String, so they are kept as text.
    ''' This class does no parsing and no range check, and Nothing leaves the element out of the
    ''' output.
    ''' </summary>
    Private simStartMonthField As String

    Private simStartDayField As String

    ''' <summary>
    ''' The end date uses the same text form as the start date. Nothing here checks that the end
    ''' falls after the start or that the day fits the month.
    ''' </summary>
    Private simEndMonthField As String

    Private simEndDayField As String

    ''' <summary>
    ''' A Boolean needs its Specified partner to show presence. With CalculateUtilityBills False and
    ''' the flag True, the output carries an explicit false element; with the flag False, the
    ''' element is dropped.
    ''' </summary>
    Private calculateUtilityBillsField As Boolean

    ''' <summary>
    ''' The class is marked Serializable, so this flag and the other private fields also travel with
    ''' runtime binary serialization, not only with XML.
    ''' </summary>
    Private calculateUtilityBillsFieldSpecified As Boolean

    ''' <summary>
    ''' Same pairing as the utility bill switch. After a read, a False here with the flag False
    ''' means the element was absent, not that output was turned off.
    ''' </summary>
    Private generateTimeseriesOutputField As Boolean

    Private generateTimeseriesOutputFieldSpecified As Boolean

    ''' <summary>
    ''' Enum field whose default is the enum's zero value. That default is written only once
    ''' timestepFieldSpecified is True.
    ''' </summary>
    Private timestepField As bldgdescSimulationTimestep

    ''' <summary>
    ''' Set to True by the serializer when a Timestep element is read. Code that builds objects in
    ''' memory must set it to True for the chosen timestep to be written.
    ''' </summary>
    Private timestepFieldSpecified As Boolean

    ''' <summary>
    ''' Same enum-plus-flag pairing as the timestep. After a read, check
    ''' CalculateHERSBuildingSpecified before trusting this value, since an absent element leaves
    ''' the enum at its zero value.
    ''' </summary>
    Private calculateHERSBuildingField As bldgdescSimulationCalculateHERSBuilding

    Private calculateHERSBuildingFieldSpecified As Boolean

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="integer")>
    Public Property SimStartMonth() As String
        Get
            Return Me.simStartMonthField
        End Get
        Set(ByVal value As String)
            Me.simStartMonthField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="integer")>
    Public Property SimStartDay() As String
        Get
            Return Me.simStartDayField
        End Get
        Set(ByVal value As String)
            Me.simStartDayField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="integer")>
    Public Property SimEndMonth() As String
        Get
            Return Me.simEndMonthField
        End Get
        Set(ByVal value As String)
            Me.simEndMonthField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="integer")>
    Public Property SimEndDay() As String
        Get
            Return Me.simEndDayField
        End Get
        Set(ByVal value As String)
            Me.simEndDayField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property CalculateUtilityBills() As Boolean
        Get
            Return Me.calculateUtilityBillsField
        End Get
        Set(ByVal value As Boolean)
            Me.calculateUtilityBillsField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property CalculateUtilityBillsSpecified() As Boolean
        Get
            Return Me.calculateUtilityBillsFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.calculateUtilityBillsFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property GenerateTimeseriesOutput() As Boolean
        Get
            Return Me.generateTimeseriesOutputField
        End Get
        Set(ByVal value As Boolean)
            Me.generateTimeseriesOutputField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property GenerateTimeseriesOutputSpecified() As Boolean
        Get
            Return Me.generateTimeseriesOutputFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.generateTimeseriesOutputFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property Timestep() As bldgdescSimulationTimestep
        Get
            Return Me.timestepField
        End Get
        Set(ByVal value As bldgdescSimulationTimestep)
            Me.timestepField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property TimestepSpecified() As Boolean
        Get
            Return Me.timestepFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.timestepFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property CalculateHERSBuilding() As bldgdescSimulationCalculateHERSBuilding
        Get
            Return Me.calculateHERSBuildingField
        End Get
        Set(ByVal value As bldgdescSimulationCalculateHERSBuilding)
            Me.calculateHERSBuildingField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property CalculateHERSBuildingSpecified() As Boolean
        Get
            Return Me.calculateHERSBuildingFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.calculateHERSBuildingFieldSpecified = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class bldgdescMisc

    ''' <summary>
    ''' Age is a Single that starts at 0. With AgeOfHomeSpecified False, no AgeOfHome element is
    ''' written, so an age of 0 and a missing age stay distinct.
    ''' </summary>
    Private ageOfHomeField As Single

    Private ageOfHomeFieldSpecified As Boolean

    ''' <summary>
    ''' Enum value whose default is its zero member. It is written only when
    ''' simTestSuiteTypeFieldSpecified is True.
    ''' </summary>
    Private simTestSuiteTypeField As bldgdescMiscSimTestSuiteType

    Private simTestSuiteTypeFieldSpecified As Boolean

    ''' <summary>
    ''' Independent of the suite type field: either enum can be present without the other, since
    ''' each has its own presence flag and nothing here ties them together.
    ''' </summary>
    Private simTestSuiteBuildingField As bldgdescMiscSimTestSuiteBuilding

    ''' <summary>
    ''' True after a read finds SimTestSuiteBuilding. It must be set by hand when the value is
    ''' assigned in code.
    ''' </summary>
    Private simTestSuiteBuildingFieldSpecified As Boolean

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property AgeOfHome() As Single
        Get
            Return Me.ageOfHomeField
        End Get
        Set(ByVal value As Single)
            Me.ageOfHomeField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property AgeOfHomeSpecified() As Boolean
        Get
            Return Me.ageOfHomeFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.ageOfHomeFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property SimTestSuiteType() As bldgdescMiscSimTestSuiteType
        Get
            Return Me.simTestSuiteTypeField
        End Get
        Set(ByVal value As bldgdescMiscSimTestSuiteType)
            Me.simTestSuiteTypeField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property SimTestSuiteTypeSpecified() As Boolean
        Get
            Return Me.simTestSuiteTypeFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.simTestSuiteTypeFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property SimTestSuiteBuilding() As bldgdescMiscSimTestSuiteBuilding
        Get
            Return Me.simTestSuiteBuildingField
        End Get
        Set(ByVal value As bldgdescMiscSimTestSuiteBuilding)
            Me.simTestSuiteBuildingField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property SimTestSuiteBuildingSpecified() As Boolean
        Get
            Return Me.simTestSuiteBuildingFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.simTestSuiteBuildingFieldSpecified = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=false)>  _
Public Class vertices

    ''' <summary>
    ''' Each array item is written as a coord element directly under vertices, with no wrapper
    ''' element around the list. XmlRoot with an empty namespace lets this class also serve as the
    ''' document root.
    ''' </summary>
    Private coordField() As coord

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("coord")>
    Public Property coord() As coord()
        Get
            ' Returns the stored array itself, not a copy, so changes a caller makes to its items
            ' show up in this object.
            Return Me.coordField
        End Get
        Set(ByVal value As coord())
            ' Stores the given array reference without copying. Passing Nothing means no coord
            ' elements are written.
            Me.coordField = value
        End Set
    End Property
End Class
