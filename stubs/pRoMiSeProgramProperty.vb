' Stand-in for the maker's pRoMiSeProgramProperty library: program property rows and the readers of their values.
Namespace pRoMiSeProgramProperty
    ''' <summary>One program property: its ID, integer value and text value.</summary>
    Public Class ProgramProperty_Data
        Public PropertyID As Integer
        Public PropertyValue As Integer
        Public PropertyTextValue As String = ""
    End Class

    Public Class ProgramPropertyFunction
        Private Shared Function FindProperty(ByVal propertyList As List(Of ProgramProperty_Data), ByVal propertyID As Integer) As ProgramProperty_Data
            If propertyList Is Nothing Then Return Nothing
            Return propertyList.Find(Function(p) p.PropertyID = propertyID)
        End Function

        Public Shared Function GetProgramPropertyValue(ByVal propertyList As List(Of ProgramProperty_Data), ByVal propertyID As Integer, ByVal defaultValue As Integer) As Integer
            Dim found As ProgramProperty_Data = FindProperty(propertyList, propertyID)
            If found Is Nothing Then Return defaultValue
            Return found.PropertyValue
        End Function

        Public Shared Function GetProgramPropertyTextValue(ByVal propertyList As List(Of ProgramProperty_Data), ByVal propertyID As Integer, ByVal defaultValue As String) As String
            Dim found As ProgramProperty_Data = FindProperty(propertyList, propertyID)
            If found Is Nothing OrElse found.PropertyTextValue Is Nothing Then Return defaultValue
            Return found.PropertyTextValue
        End Function

        ''' <summary>Position index of a split settings string as a number; the default when absent or not a number.</summary>
        Public Shared Function GetPropertyValueFromArray(ByVal values() As String, ByVal index As Integer, ByVal defaultValue As Integer) As Integer
            Return GetValueFromPropertyText(GetPropertyTextValueFromArray(values, index, ""), defaultValue)
        End Function

        Public Shared Function GetPropertyTextValueFromArray(ByVal values() As String, ByVal index As Integer, ByVal defaultValue As String) As String
            If values Is Nothing OrElse index < 0 OrElse index >= values.Length Then Return defaultValue
            Return values(index).Trim()
        End Function

        Public Shared Function GetValueFromPropertyText(ByVal propertyText As String, ByVal defaultValue As Integer) As Integer
            Dim value As Integer
            If Integer.TryParse(propertyText, Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, value) Then Return value
            Return defaultValue
        End Function
    End Class
End Namespace
