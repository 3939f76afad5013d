Namespace eBook.DataLayer
    ''' <summary>
    ''' Templates (TEMPLATES) and their fields (TEMPLATE_FIELDS, kept in the template's order).
    ''' </summary>
    Public Class CLS_TemplateDAL
        Public Property ConnectionString As String

        Public Sub New()
            Me.ConnectionString = Common.DataLayer.CLS_DataAccess.DefaultConnectionString()
        End Sub
        ''' <summary>
        ''' CLS_MAESTRA uses this overload to read template fields over its own connection string
        ''' instead of the default one.
        ''' </summary>
        Public Sub New(ByVal ConnectionString As String)
            Me.ConnectionString = ConnectionString
        End Sub

        Public Function Insert() As Integer
            ' Creates a template row from column defaults only and returns its generated Id. The
            ' template's fields are stored separately through SaveFields.
            Return CInt(Common.DataLayer.CLS_DataAccess.ExecuteScalar(Me.ConnectionString, "INSERT INTO TEMPLATES DEFAULT VALUES RETURNING Id"))
        End Function

        ''' <summary>
        ''' Returns the fields of every section of the template in FieldOrder.
        ''' </summary>
        Public Function GetFields(ByVal TemplateId As Integer) As DataTable
            Return Common.DataLayer.CLS_DataAccess.GetDataTable(Me.ConnectionString,
                "SELECT * FROM TEMPLATE_FIELDS WHERE TemplateId = @p0 ORDER BY FieldOrder", TemplateId)
        End Function

        ''' <summary>
        ''' Returns the fields of one section only. CLS_MAESTRA passes "E" or "D" here when it
        ''' builds a table.
        ''' </summary>
        Public Function GetFields(ByVal TemplateId As Integer, ByVal SectionType As String) As DataTable
            Return Common.DataLayer.CLS_DataAccess.GetDataTable(Me.ConnectionString,
                "SELECT * FROM TEMPLATE_FIELDS WHERE TemplateId = @p0 AND SectionType = @p1 ORDER BY FieldOrder", TemplateId, SectionType)
        End Function

        ''' <summary>Replaces the stored fields of the template with the fields given.</summary>
        Public Sub SaveFields(ByVal TemplateId As Integer, ByVal Fields As BusinessLayer.CLS_Template_Field_Collection)
            ' Deleting first makes a save a full replacement. An empty collection leaves the
            ' template with no fields.
            Common.DataLayer.CLS_DataAccess.ExecuteNonQuery(Me.ConnectionString, "DELETE FROM TEMPLATE_FIELDS WHERE TemplateId = @p0", TemplateId)
            ' FieldOrder is the collection index, so three fields are stored as 0, 1 and 2, and
            ' GetFields returns them in the order they were given.
            For i As Integer = 0 To Fields.Count - 1
                With Fields(i)
                    ' SectionType is stored in its string form, which is what
                    ' GetFields(TemplateId, SectionType) compares against.
                    Common.DataLayer.CLS_DataAccess.ExecuteNonQuery(Me.ConnectionString,
                        "INSERT INTO TEMPLATE_FIELDS (TemplateId, FieldOrder, FieldName, Description, FieldType, SectionType, Length, BaseField, " &
                        "Coord_X, Coord_Y, isMandatory, Letter, Read_Only, TabIndex, Width) " &
                        "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14)",
                        TemplateId, i, .FieldName, .Description, .FieldType, CStr(.SectionType), .Length, .BaseField,
                        .Coord_X, .Coord_Y, .isMandatory, .Letter, .Read_Only, .TabIndex, .Width)
                End With
            Next
        End Sub
    End Class
End Namespace
