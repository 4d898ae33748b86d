''' <summary>
''' Grid columns of the set-up panels, each bound to one property of the shown business objects
''' (the grids name their columns, so the objects' state flags IsNew, IsDirty... stay out of them).
''' </summary>
Friend Module EditorColumns

    Friend Function TextColumn(ByVal propertyName As String, ByVal header As String, Optional ByVal isReadOnly As Boolean = False) As DataGridViewColumn
        Return New DataGridViewTextBoxColumn With {.Name = propertyName, .DataPropertyName = propertyName, .HeaderText = header, .ReadOnly = isReadOnly}
    End Function

    Friend Function CheckColumn(ByVal propertyName As String, ByVal header As String, Optional ByVal isReadOnly As Boolean = False) As DataGridViewColumn
        Return New DataGridViewCheckBoxColumn With {.Name = propertyName, .DataPropertyName = propertyName, .HeaderText = header, .ReadOnly = isReadOnly}
    End Function

    ''' <summary>
    ''' A choice of the claim-edit rule sets (CMLibrary.RuleSets) by name, bound to a Guid property;
    ''' "(none)" stands for Guid.Empty, the value of a payer without a rule set.
    ''' </summary>
    Friend Function RuleSetColumn(ByVal propertyName As String, ByVal header As String) As DataGridViewColumn
        Dim choices As New DataTable
        choices.Columns.Add("Name", GetType(String))
        choices.Columns.Add("ID", GetType(Guid))
        choices.Rows.Add("(none)", Guid.Empty)
        For Each rs As CMLibrary.RuleSet In CMLibrary.RuleSets.GetRuleSets("")
            choices.Rows.Add(rs.Description, rs.ID)
        Next
        Return New DataGridViewComboBoxColumn With {.Name = propertyName, .DataPropertyName = propertyName, .HeaderText = header,
            .DataSource = choices, .DisplayMember = "Name", .ValueMember = "ID"}
    End Function

End Module
