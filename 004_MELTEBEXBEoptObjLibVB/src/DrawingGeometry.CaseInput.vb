' Loads a saved case file of key=value lines into a DrawingGeometry and returns the location and
' timestep it names. RetrieveCaseInput first resets the geometry to defaults. It then maps each
' key to heights, room counts, roof settings or floor-plan rows. Any key it does not recognise is
' passed on as a rendering option. The stories list filled by InitializeStories fixes which list
' index each numbered key writes to.
Option Explicit On
Imports System.Drawing

Imports MELTEBEX.BEopt.BEoptCommon

Partial Public Class DrawingGeometry

    Inherits DBProjectObject

#Region "Variables"

#End Region

#Region "Methods"
    ''' <summary>
    ''' Returns (location, timestep), left at an empty string and 0 when the file lacks those keys.
    ''' Any exception from parsing a value propagates after the reader is closed.
    ''' </summary>
    Shared Function RetrieveCaseInput(ByRef dwgGeo As DrawingGeometry, ByRef PathAndFileName As String) As Tuple(Of String, Integer)
        Dim objDataLine As String
        Dim nLoc As Integer
        Dim strObjId As String
        Dim strObjProp As String
        Dim strObjPropValue As String
        Dim objReader As System.IO.StreamReader
        Dim nCount As Short
        Dim nRoofType As Integer
        Dim CityLocationFromFile As String
        Dim Timestep As Integer

        CityLocationFromFile = String.Empty
        Timestep = 0
        objReader = New System.IO.StreamReader(PathAndFileName)
        Try
        ' Defaults are set before the file is read, so a key absent from the file keeps its
        ' default value.
        dwgGeo.InitializeVars()
        dwgGeo.ClearData()
        dwgGeo.ResetRenderingOptions()
        dwgGeo.UsingGeoInputFile = True

        Do While objReader.Peek <> -1 'Scan until end of file

            objDataLine = objReader.ReadLine   'Read in line of data
            ' InStr is 1-based, and lines without "=" are skipped. For "NumBedrooms=3", nLoc is
            ' 12, the key is the first 11 characters, and the value is the last 13 - 12 = 1
            ' character, "3".
            nLoc = InStr(objDataLine, "=") 'find = in line
            If nLoc > 0 Then
                strObjId = Left(objDataLine, nLoc - 1)       'get name of object
                ' The value keeps everything after the first "=", including any later "="
                ' characters.
                objDataLine = Right(objDataLine, Len(objDataLine) - nLoc)    'get property

                Select Case strObjId
                    Case "Location" : CityLocationFromFile = objDataLine
                    Case "Timestep" : Timestep = CInt(objDataLine)

                    ' The stories list puts the second story at index 3, so RoofType2 through
                    ' RoofType4 write to indexes 3 through 5.
                    Case "RoofType2" : nRoofType = 3 : dwgGeo.DRAW_SetRoofType(nRoofType, objDataLine)
                    Case "RoofType3" : nRoofType = 4 : dwgGeo.DRAW_SetRoofType(nRoofType, objDataLine)
                    Case "RoofType4" : nRoofType = 5 : dwgGeo.DRAW_SetRoofType(nRoofType, objDataLine)
                    Case "RoofPitch2" : dwgGeo.stories(3).RoofPitch = CSng(objDataLine)
                    Case "RoofPitch3" : dwgGeo.stories(4).RoofPitch = CSng(objDataLine)
                    Case "RoofPitch4" : dwgGeo.stories(5).RoofPitch = CSng(objDataLine)

                    Case "NumBedrooms" : dwgGeo.NumBeds = CInt(objDataLine)
                    Case "NumBathrooms" : dwgGeo.NumBaths = CInt(objDataLine)
                    Case "NumOccupants"
                        ' The literal "Default" clears the count to Nothing instead of parsing it
                        ' as a number.
                        If objDataLine = "Default" Then
                            dwgGeo.NumOccupants = Nothing
                        Else
                            dwgGeo.NumOccupants = CInt(objDataLine)
                        End If
                    Case "CrawlspaceHeight" : dwgGeo.CrawlspaceHeight = CSng(objDataLine)
                    Case "PierbeamHeight" : dwgGeo.PierbeamHeight = CSng(objDataLine)
                    Case "BasementHeight" : dwgGeo.BasementHeight = CSng(objDataLine)
                    Case "FoundationAboveGradeHeight" : dwgGeo.FoundationAboveGradeHeight = CSng(objDataLine)
                    ' StoryHeightN goes to stories(N + 1), the roof keys' offset: StoryHeight1 is the
                    ' first story, stories(2).
                    Case "StoryHeight1" : dwgGeo.stories(2).StoryHeight = CSng(objDataLine)
                    Case "StoryHeight2" : dwgGeo.stories(3).StoryHeight = CSng(objDataLine)
                    Case "StoryHeight3" : dwgGeo.stories(4).StoryHeight = CSng(objDataLine)

                    Case "DrawingForLevel0", "DrawingForLevel1", "DrawingForLevel2", "DrawingForLevel3", "DrawingForLevel4", "DrawingForLevel5"
                        ' All six case labels are handled below, so the -1 initial value is always
                        ' replaced.
                        Dim nStoryNum As Short = -1
                        If strObjId = "DrawingForLevel0" Then
                            nStoryNum = 1
                        ElseIf strObjId = "DrawingForLevel1" Then
                            nStoryNum = 2
                        ElseIf strObjId = "DrawingForLevel2" Then
                            nStoryNum = 3
                        ElseIf strObjId = "DrawingForLevel3" Then
                            nStoryNum = 4
                        ElseIf strObjId = "DrawingForLevel4" Then
                            nStoryNum = 5
                        ElseIf strObjId = "DrawingForLevel5" Then
                            nStoryNum = 6
                        End If
                        ' Rows within each level block are numbered from 1. SetLevelFromString
                        ' receives the row number together with the space collections it updates.
                        nCount = 0
                        Do While objReader.Peek <> -1
                            objDataLine = objReader.ReadLine()
                            ' The terminating line is consumed here and not re-dispatched. A block
                            ' with no terminator simply runs to the end of the file.
                            If objDataLine.Contains("=End") Then Exit Do
                            nCount = CShort(nCount + 1)
                            dwgGeo.SetLevelFromString(nStoryNum, nCount, objDataLine, dwgGeo.NumSpaces, dwgGeo.spaces, dwgGeo.GridSpaceNumStored, dwgGeo.OpenProjMin, dwgGeo.OpenProjMax)
                        Loop
                    ' Every unmatched key, such as StoryHeight4, ends up here as a rendering
                    ' option name and value.
                    Case Else
                        strObjPropValue = objDataLine
                        strObjProp = strObjId 'property
                        dwgGeo.SetRenderingOption(strObjProp, strObjPropValue)
                End Select

            End If
        Loop

        Finally
            ' The reader is closed whether the loop finishes or a conversion throws.
            objReader.Close()
        End Try

        ' This runs only after the whole file parsed without error. It rebuilds the drawing arrays
        ' from the loaded levels and recenters them.
        dwgGeo.SetDrawingArraysAndRecenter()
        dwgGeo.UpdateHasFoundationTypes()
        Return Tuple.Create(Of String, Integer)(CityLocationFromFile, Timestep)
    End Function

    ''' <summary>
    ''' Sets the foundation heights and the retrofit age that RetrieveCaseInput relies on before any
    ''' file values override them.
    ''' </summary>
    Sub InitializeVars()
        CrawlspaceHeight = 4.0
        PierbeamHeight = 3.0
        BasementHeight = 8.0
        FoundationAboveGradeHeight = 1.0
        AutoDraw_ResetLastSpaceNums()
        RetrofitAgeOfHome = 50
    End Sub

    ''' <summary>
    ''' Appends seven stories in order: index 0 is an unused entry, 1 is the foundation, 2 to 5 are
    ''' the first to fourth stories, and 6 is the roof. Only indexes 1 and 2 start enabled, and only
    ''' stories 2 to 4 get a 0.5 pitch.
    ''' </summary>
    Private Sub InitializeStories()
        stories.Add(New Story(False, Nothing, Nothing, Story.RoofTypeNum.Gable, Nothing, Story.RoofStructureType.TrussCantilever))
        stories.Add(New Story(True, Story.StoryTypeEnum.Foundation, Nothing, Story.RoofTypeNum.Gable, Nothing, Story.RoofStructureType.TrussCantilever))
        stories.Add(New Story(True, Story.StoryTypeEnum.First, 8, Story.RoofTypeNum.Gable, Nothing, Story.RoofStructureType.TrussCantilever))
        stories.Add(New Story(False, Story.StoryTypeEnum.Second, 8, Story.RoofTypeNum.Gable, 0.5F, Story.RoofStructureType.TrussCantilever))
        stories.Add(New Story(False, Story.StoryTypeEnum.Third, 8, Story.RoofTypeNum.Gable, 0.5F, Story.RoofStructureType.TrussCantilever))
        stories.Add(New Story(False, Story.StoryTypeEnum.Fourth, 8, Story.RoofTypeNum.Gable, 0.5F, Story.RoofStructureType.TrussCantilever))
        stories.Add(New Story(False, Story.StoryTypeEnum.Roof, Nothing, Story.RoofTypeNum.Gable, Nothing, Story.RoofStructureType.TrussCantilever))

    End Sub

#End Region

End Class
