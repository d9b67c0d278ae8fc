' Enumerations of the building description schema that the bldgdesc classes use.
Imports System.Xml.Serialization

Public Enum bldgdescSimulationTimestep
    <XmlEnum("1")> timestep
    <XmlEnum("2")> timestep2
    <XmlEnum("3")> timestep3
    <XmlEnum("4")> timestep4
    <XmlEnum("5")> timestep5
    <XmlEnum("6")> timestep6
    <XmlEnum("10")> timestep10
    <XmlEnum("12")> timestep12
    <XmlEnum("15")> timestep15
    <XmlEnum("20")> timestep20
    <XmlEnum("30")> timestep30
    <XmlEnum("60")> hourly
End Enum

Public Enum bldgdescSimulationCalculateHERSBuilding
    Reference
    Rated
End Enum

Public Enum bldgdescMiscSimTestSuiteType
    standard
    seem
    cse
End Enum

' Test-suite buildings are named in the suite's own file, so the schema leaves the value open.
Public Enum bldgdescMiscSimTestSuiteBuilding
    <XmlEnum("")> Item
End Enum

Public Enum bldgdescSiteTerrainType
    Rural
    Suburban
    Urban
End Enum

' Same order as PVProductionTypes, which is cast to this enum.
Public Enum bldgdescSiteFuelElectricUtility_ratePv_production_type
    NetMetering
    FeedInTariff
End Enum

Public Enum bldgdescSiteFuelElectricUtility_rateNet_metering_excess_sellback_type
    MonthlyAverage
    UserSpecified
End Enum

Public Enum bldgdescGeometryHouse
    main
    neighbor
End Enum

Public Enum bldgdescGeometryRoofStructure
    trusscantilever
    rafter
End Enum

Public Enum bldgdescGeometryRoofRoof_type
    gable
    hip
End Enum

' The space types written to the file (Space.PassToXML), by their XML names; each has the value of
' its Space.SpaceTypeEnum member.
Public Enum spacetypeType
    Crawlspace = 2
    UnfinishedBasement = 3
    FinishedBasement = 4
    PierBeam = 5
    Living = 6
    Garage = 7
    UnfinishedAttic = 9
    FinishedAttic = 10
    PorchRoof = 13
    Deck = 14
    MFAdiabatic = 15
    MFBufferSpace = 16
    MFHeatedSpace = 17
    MFNonFreezingSpace = 18
    Ground = 19
    Outside = 20
End Enum
