''' <summary>
''' The game's documents folder and the user's culture, which the programs read.
''' </summary>
Public Class TS3CC
    Public Shared ReadOnly Property Sims3MyDocFolder As String
        Get
            Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Electronic Arts", "The Sims 3")
        End Get
    End Property

    ''' <summary>
    ''' The current UI culture's name, such as "zh-CN", or "" for the invariant culture.
    ''' </summary>
    Public Shared ReadOnly Property CultureName As String
        Get
            Return Globalization.CultureInfo.CurrentUICulture.Name
        End Get
    End Property
End Class
