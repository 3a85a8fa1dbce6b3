Imports POSMySQL.POSControl

Namespace pRoMiSeProgramProperty

    Public Class ProgramPropertyFunction
        ''' <summary>A value of ProgramPropertyValue, or defaultValue when the row is missing.</summary>
        Public Shared Function GetProgramPropertyValueInDB(ByVal db As CDBUtil, ByVal cnn As MySqlConnection, ByVal programTypeID As Integer, ByVal keyID As Integer, ByVal propertyID As Integer, ByVal defaultValue As String) As String
            Dim dt As DataTable = CDBUtil.Query(cnn, "SELECT PropertyValue FROM ProgramPropertyValue WHERE ProgramTypeID=@p0 AND KeyID=@p1 AND PropertyID=@p2", programTypeID, keyID, propertyID)
            ' An empty result, not an error, is the only case that yields defaultValue.
            If dt.Rows.Count = 0 Then Return defaultValue
            ' Only the first row is read if several rows share the three keys, and a row holding a
            ' null value is converted rather than replaced by defaultValue.
            Return dt.Rows(0)("PropertyValue")
        End Function
    End Class

End Namespace
