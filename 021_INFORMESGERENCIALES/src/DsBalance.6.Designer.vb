Option Strict Off
Option Explicit On

Partial Public Class DsBalance
    Inherits Global.System.Data.DataSet
    
    Partial Public Class DetalleRow
        Inherits Global.System.Data.DataRow
        
        Private tableDetalle As DetalleDataTable
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableDetalle = CType(Me.Table,DetalleDataTable)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Campo17() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo17Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Campo17' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo17Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Campo18() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo18Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Campo18' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo18Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Campo19() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo19Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Campo19' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo19Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Campo20() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo20Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Campo20' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo20Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Campo21() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo21Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Campo21' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo21Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Campo22() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo22Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Campo22' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo22Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Campo23() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo23Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Campo23' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo23Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Campo24() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo24Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Campo24' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo24Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Campo25() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo25Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Campo25' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo25Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Campo26() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo26Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Campo26' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo26Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Campo27() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo27Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Campo27' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo27Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Campo28() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo28Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Campo28' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo28Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Campo29() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo29Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Campo29' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo29Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Campo30() As String
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Campo30Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Campo30' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Campo30Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Numero1() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Numero1Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Numero1' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Numero1Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Numero2() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Numero2Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Numero2' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Numero2Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Numero3() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Numero3Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Numero3' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Numero3Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Numero4() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Numero4Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Numero4' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Numero4Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Numero5() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Numero5Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Numero5' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Numero5Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Numero6() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Numero6Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Numero6' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Numero6Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Numero7() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Numero7Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Numero7' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Numero7Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Numero8() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Numero8Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Numero8' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Numero8Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Numero9() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Numero9Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Numero9' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Numero9Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Numero10() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Numero10Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Numero10' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Numero10Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Numero11() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Numero11Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Numero11' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Numero11Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Numero12() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Numero12Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Numero12' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Numero12Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Numero13() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Numero13Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Numero13' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Numero13Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Numero14() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Numero14Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Numero14' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Numero14Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Numero15() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Numero15Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Numero15' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Numero15Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Numero16() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Numero16Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Numero16' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Numero16Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Numero17() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Numero17Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Numero17' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Numero17Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Numero18() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Numero18Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Numero18' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Numero18Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Numero19() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Numero19Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Numero19' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Numero19Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Numero20() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Numero20Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Numero20' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Numero20Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Numero21() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Numero21Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Numero21' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Numero21Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Numero22() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Numero22Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Numero22' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Numero22Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Numero23() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Numero23Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Numero23' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Numero23Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Numero24() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Numero24Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Numero24' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Numero24Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Numero25() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Numero25Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Numero25' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Numero25Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Numero26() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableDetalle.Numero26Column),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Numero26' in table 'Detalle' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDetalle.Numero26Column) = value
            End Set
        End Property
        
    End Class
    
End Class
