Imports System.Diagnostics
Imports System.Reflection

''' <summary>
''' Each call rereads the executing assembly's file version resource, so values follow the file on
''' disk.
''' </summary>
Public Class VB6AppObject
    ''' <summary>
    ''' Only stores and returns the string; nothing in this class opens or checks the path.
    ''' </summary>
    Public Property HelpFile() As String
        Get
            Return _HelpFile
        End Get
        Set(ByVal value As String)
            _HelpFile = value
        End Set
    End Property
    ''' <summary>
    ''' Stays Nothing until the setter runs.
    ''' </summary>
    Dim _HelpFile As String

    Function Title() As String
        ' This is the assembly's simple name, not its title attribute.
        Title = Assembly.GetExecutingAssembly.GetName().Name
    End Function
    Function ExeName() As String
        ' Location gives the full path of the assembly file, including its extension, not just a
        ' file name.
        ExeName = Assembly.GetExecutingAssembly.Location
    End Function
    ''' <summary>
    ''' Reads the product version, not the file version, so Major, Minor and Revision all come from
    ''' the ProductVersion parts.
    ''' </summary>
    Function Major() As String
        Major = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly.Location).ProductMajorPart.ToString
    End Function
    Function Minor() As String
        Minor = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly.Location).ProductMinorPart.ToString
    End Function
    Function Revision() As String
        Revision = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly.Location).ProductBuildPart.ToString
    End Function
    ''' <summary>
    ''' Returns the resource's LegalCopyright text as stored, with no trimming.
    ''' </summary>
    Function LegalCopyrights() As String
        LegalCopyrights = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly.Location).LegalCopyright
    End Function
    Function LegalTrademarks() As String
        LegalTrademarks = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly.Location).LegalTrademarks
    End Function
    Function CompanyName() As String
        CompanyName = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly.Location).CompanyName
    End Function
    Function Comments() As String
        Comments = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly.Location).Comments
    End Function
End Class
