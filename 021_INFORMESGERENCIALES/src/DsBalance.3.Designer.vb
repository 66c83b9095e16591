Option Strict Off
Option Explicit On

Partial Public Class DsBalance
    Inherits Global.System.Data.DataSet
    
    Partial Public Class DetalleDataTable
        Inherits Global.System.Data.DataTable
        Implements Global.System.Collections.IEnumerable
        
        Private columnCampo1 As Global.System.Data.DataColumn
        
        Private columnCampo2 As Global.System.Data.DataColumn
        
        Private columnCampo3 As Global.System.Data.DataColumn
        
        Private columnCampo4 As Global.System.Data.DataColumn
        
        Private columnCampo5 As Global.System.Data.DataColumn
        
        Private columnCampo6 As Global.System.Data.DataColumn
        
        Private columnCampo7 As Global.System.Data.DataColumn
        
        Private columnCampo8 As Global.System.Data.DataColumn
        
        Private columnCampo9 As Global.System.Data.DataColumn
        
        Private columnCampo10 As Global.System.Data.DataColumn
        
        Private columnCampo11 As Global.System.Data.DataColumn
        
        Private columnCampo12 As Global.System.Data.DataColumn
        
        Private columnCampo13 As Global.System.Data.DataColumn
        
        Private columnCampo14 As Global.System.Data.DataColumn
        
        Private columnCampo15 As Global.System.Data.DataColumn
        
        Private columnCampo16 As Global.System.Data.DataColumn
        
        Private columnCampo17 As Global.System.Data.DataColumn
        
        Private columnCampo18 As Global.System.Data.DataColumn
        
        Private columnCampo19 As Global.System.Data.DataColumn
        
        Private columnCampo20 As Global.System.Data.DataColumn
        
        Private columnCampo21 As Global.System.Data.DataColumn
        
        Private columnCampo22 As Global.System.Data.DataColumn
        
        Private columnCampo23 As Global.System.Data.DataColumn
        
        Private columnCampo24 As Global.System.Data.DataColumn
        
        Private columnCampo25 As Global.System.Data.DataColumn
        
        Private columnCampo26 As Global.System.Data.DataColumn
        
        Private columnCampo27 As Global.System.Data.DataColumn
        
        Private columnCampo28 As Global.System.Data.DataColumn
        
        Private columnCampo29 As Global.System.Data.DataColumn
        
        Private columnCampo30 As Global.System.Data.DataColumn
        
        Private columnNumero1 As Global.System.Data.DataColumn
        
        Private columnNumero2 As Global.System.Data.DataColumn
        
        Private columnNumero3 As Global.System.Data.DataColumn
        
        Private columnNumero4 As Global.System.Data.DataColumn
        
        Private columnNumero5 As Global.System.Data.DataColumn
        
        Private columnNumero6 As Global.System.Data.DataColumn
        
        Private columnNumero7 As Global.System.Data.DataColumn
        
        Private columnNumero8 As Global.System.Data.DataColumn
        
        Private columnNumero9 As Global.System.Data.DataColumn
        
        Private columnNumero10 As Global.System.Data.DataColumn
        
        Private columnNumero11 As Global.System.Data.DataColumn
        
        Private columnNumero12 As Global.System.Data.DataColumn
        
        Private columnNumero13 As Global.System.Data.DataColumn
        
        Private columnNumero14 As Global.System.Data.DataColumn
        
        Private columnNumero15 As Global.System.Data.DataColumn
        
        Private columnNumero16 As Global.System.Data.DataColumn
        
        Private columnNumero17 As Global.System.Data.DataColumn
        
        Private columnNumero18 As Global.System.Data.DataColumn
        
        Private columnNumero19 As Global.System.Data.DataColumn
        
        Private columnNumero20 As Global.System.Data.DataColumn
        
        Private columnNumero21 As Global.System.Data.DataColumn
        
        Private columnNumero22 As Global.System.Data.DataColumn
        
        Private columnNumero23 As Global.System.Data.DataColumn
        
        Private columnNumero24 As Global.System.Data.DataColumn
        
        Private columnNumero25 As Global.System.Data.DataColumn
        
        Private columnNumero26 As Global.System.Data.DataColumn
        
        Private columnNumero27 As Global.System.Data.DataColumn
        
        Private columnNumero28 As Global.System.Data.DataColumn
        
        Private columnNumero29 As Global.System.Data.DataColumn
        
        Private columnNumero30 As Global.System.Data.DataColumn
        
        Private columnImagen1 As Global.System.Data.DataColumn
        
        Private columnImagen2 As Global.System.Data.DataColumn
        
        Private columnCheck1 As Global.System.Data.DataColumn
        
        Private columnNumero31 As Global.System.Data.DataColumn
        
        Private columnNumero32 As Global.System.Data.DataColumn
        
        Private columnNumero33 As Global.System.Data.DataColumn
        
        Private columnNumero34 As Global.System.Data.DataColumn
        
        Private columnNumero35 As Global.System.Data.DataColumn
        
        Private columnNumero36 As Global.System.Data.DataColumn
        
        Private columnNumero37 As Global.System.Data.DataColumn
        
        Private columnNumero38 As Global.System.Data.DataColumn
        
        Private columnNumero39 As Global.System.Data.DataColumn
        
        Private columnNumero40 As Global.System.Data.DataColumn
        
        Private columnNumero41 As Global.System.Data.DataColumn
        
        Private columnNumero42 As Global.System.Data.DataColumn
        
        Private columnNumero43 As Global.System.Data.DataColumn
        
        Private columnNumero44 As Global.System.Data.DataColumn
        
        Private columnNumero45 As Global.System.Data.DataColumn
        
        Private columnNumero46 As Global.System.Data.DataColumn
        
        Private columnNumero47 As Global.System.Data.DataColumn
        
        Private columnNumero48 As Global.System.Data.DataColumn
        
        Private columnNumero49 As Global.System.Data.DataColumn
        
        Private columnNumero50 As Global.System.Data.DataColumn
        
        Private columnNumero51 As Global.System.Data.DataColumn
        
        Private columnNumero52 As Global.System.Data.DataColumn
        
        Private columnNumero53 As Global.System.Data.DataColumn
        
        Private columnNumero54 As Global.System.Data.DataColumn
        
        Private columnNumero55 As Global.System.Data.DataColumn
        
        Private columnNumero56 As Global.System.Data.DataColumn
        
        Private columnNumero57 As Global.System.Data.DataColumn
        
        Private columnNumero58 As Global.System.Data.DataColumn
        
        Private columnNumero59 As Global.System.Data.DataColumn
        
        Private columnNumero60 As Global.System.Data.DataColumn
        
        Private columnNumero61 As Global.System.Data.DataColumn
        
        Private columnNumero62 As Global.System.Data.DataColumn
        
        Private columnNumero63 As Global.System.Data.DataColumn
        
        Private columnNumero64 As Global.System.Data.DataColumn
        
        Private columnNumero65 As Global.System.Data.DataColumn
        
        Private columnNumero66 As Global.System.Data.DataColumn
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Sub New()
            MyBase.New
            Me.TableName = "Detalle"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            If (table.Namespace <> table.DataSet.Namespace) Then
                Me.Namespace = table.Namespace
            End If
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Campo17Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo17
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Campo18Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo18
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Campo19Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo19
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Campo20Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo20
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Campo21Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo21
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Campo22Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo22
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Campo23Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo23
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Campo24Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo24
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Campo25Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo25
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Campo26Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo26
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Campo27Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo27
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Campo28Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo28
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Campo29Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo29
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Campo30Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCampo30
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero1
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero2Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero2
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero3Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero3
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero4Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero4
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero5Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero5
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero6Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero6
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero7Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero7
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero8Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero8
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero9Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero9
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero10Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero10
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero11Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero11
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero12Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero12
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero13Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero13
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero14Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero14
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero15Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero15
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero16Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero16
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero17Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero17
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero18Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero18
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero19Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero19
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero20Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero20
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero21Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero21
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero22Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero22
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero23Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero23
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero24Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero24
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero25Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero25
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero26Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero26
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero27Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero27
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero28Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero28
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero29Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero29
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero30Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero30
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Imagen1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnImagen1
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Imagen2Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnImagen2
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Check1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnCheck1
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero31Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero31
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero32Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero32
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero33Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero33
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero34Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero34
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero35Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero35
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero36Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero36
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero37Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero37
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero38Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero38
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero39Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero39
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero40Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero40
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero41Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero41
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero42Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero42
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero43Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero43
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero44Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero44
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero45Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero45
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero46Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero46
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero47Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero47
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero48Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero48
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero49Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero49
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero50Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero50
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero51Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero51
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero52Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero52
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero53Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero53
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero54Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero54
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero55Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero55
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero56Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero56
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero57Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero57
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero58Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero58
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero59Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero59
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero60Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero60
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero61Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero61
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero62Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero62
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero63Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero63
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero64Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero64
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero65Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero65
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Numero66Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumero66
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
         Global.System.ComponentModel.Browsable(False)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Default ReadOnly Property Item(ByVal index As Integer) As DetalleRow
            Get
                Return CType(Me.Rows(index),DetalleRow)
            End Get
        End Property
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Event DetalleRowChanging As DetalleRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Event DetalleRowChanged As DetalleRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Event DetalleRowDeleting As DetalleRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Event DetalleRowDeleted As DetalleRowChangeEventHandler
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Overloads Sub AddDetalleRow(ByVal row As DetalleRow)
            Me.Rows.Add(row)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Overloads Function AddDetalleRow( _
                    ByVal Campo1 As String,  _
                    ByVal Campo2 As String,  _
                    ByVal Campo3 As String,  _
                    ByVal Campo4 As String,  _
                    ByVal Campo5 As String,  _
                    ByVal Campo6 As String,  _
                    ByVal Campo7 As String,  _
                    ByVal Campo8 As String,  _
                    ByVal Campo9 As String,  _
                    ByVal Campo10 As String,  _
                    ByVal Campo11 As String,  _
                    ByVal Campo12 As String,  _
                    ByVal Campo13 As String,  _
                    ByVal Campo14 As String,  _
                    ByVal Campo15 As String,  _
                    ByVal Campo16 As String,  _
                    ByVal Campo17 As String,  _
                    ByVal Campo18 As String,  _
                    ByVal Campo19 As String,  _
                    ByVal Campo20 As String,  _
                    ByVal Campo21 As String,  _
                    ByVal Campo22 As String,  _
                    ByVal Campo23 As String,  _
                    ByVal Campo24 As String,  _
                    ByVal Campo25 As String,  _
                    ByVal Campo26 As String,  _
                    ByVal Campo27 As String,  _
                    ByVal Campo28 As String,  _
                    ByVal Campo29 As String,  _
                    ByVal Campo30 As String,  _
                    ByVal Numero1 As Decimal,  _
                    ByVal Numero2 As Decimal,  _
                    ByVal Numero3 As Decimal,  _
                    ByVal Numero4 As Decimal,  _
                    ByVal Numero5 As Decimal,  _
                    ByVal Numero6 As Decimal,  _
                    ByVal Numero7 As Decimal,  _
                    ByVal Numero8 As Decimal,  _
                    ByVal Numero9 As Decimal,  _
                    ByVal Numero10 As Decimal,  _
                    ByVal Numero11 As Decimal,  _
                    ByVal Numero12 As Decimal,  _
                    ByVal Numero13 As Decimal,  _
                    ByVal Numero14 As Decimal,  _
                    ByVal Numero15 As Decimal,  _
                    ByVal Numero16 As Decimal,  _
                    ByVal Numero17 As Decimal,  _
                    ByVal Numero18 As Decimal,  _
                    ByVal Numero19 As Decimal,  _
                    ByVal Numero20 As Decimal,  _
                    ByVal Numero21 As Decimal,  _
                    ByVal Numero22 As Decimal,  _
                    ByVal Numero23 As Decimal,  _
                    ByVal Numero24 As Decimal,  _
                    ByVal Numero25 As Decimal,  _
                    ByVal Numero26 As Decimal,  _
                    ByVal Numero27 As Decimal,  _
                    ByVal Numero28 As Decimal,  _
                    ByVal Numero29 As Decimal,  _
                    ByVal Numero30 As Decimal,  _
                    ByVal Imagen1 As Byte(),  _
                    ByVal Imagen2 As Byte(),  _
                    ByVal Check1 As Boolean,  _
                    ByVal Numero31 As Decimal,  _
                    ByVal Numero32 As Decimal,  _
                    ByVal Numero33 As Decimal,  _
                    ByVal Numero34 As Decimal,  _
                    ByVal Numero35 As Decimal,  _
                    ByVal Numero36 As Decimal,  _
                    ByVal Numero37 As Decimal,  _
                    ByVal Numero38 As Decimal,  _
                    ByVal Numero39 As Decimal,  _
                    ByVal Numero40 As Decimal,  _
                    ByVal Numero41 As Decimal,  _
                    ByVal Numero42 As Decimal,  _
                    ByVal Numero43 As Decimal,  _
                    ByVal Numero44 As Decimal,  _
                    ByVal Numero45 As Decimal,  _
                    ByVal Numero46 As Decimal,  _
                    ByVal Numero47 As Decimal,  _
                    ByVal Numero48 As Decimal,  _
                    ByVal Numero49 As Decimal,  _
                    ByVal Numero50 As Decimal,  _
                    ByVal Numero51 As Decimal,  _
                    ByVal Numero52 As Decimal,  _
                    ByVal Numero53 As Decimal,  _
                    ByVal Numero54 As Decimal,  _
                    ByVal Numero55 As Decimal,  _
                    ByVal Numero56 As Decimal,  _
                    ByVal Numero57 As Decimal,  _
                    ByVal Numero58 As Decimal,  _
                    ByVal Numero59 As Decimal,  _
                    ByVal Numero60 As Decimal,  _
                    ByVal Numero61 As Decimal,  _
                    ByVal Numero62 As Decimal,  _
                    ByVal Numero63 As Decimal,  _
                    ByVal Numero64 As Decimal,  _
                    ByVal Numero65 As Decimal,  _
                    ByVal Numero66 As Decimal) As DetalleRow
            Dim rowDetalleRow As DetalleRow = CType(Me.NewRow,DetalleRow)
            Dim columnValuesArray() As Object = New Object() {Campo1, Campo2, Campo3, Campo4, Campo5, Campo6, Campo7, Campo8, Campo9, Campo10, Campo11, Campo12, Campo13, Campo14, Campo15, Campo16, Campo17, Campo18, Campo19, Campo20, Campo21, Campo22, Campo23, Campo24, Campo25, Campo26, Campo27, Campo28, Campo29, Campo30, Numero1, Numero2, Numero3, Numero4, Numero5, Numero6, Numero7, Numero8, Numero9, Numero10, Numero11, Numero12, Numero13, Numero14, Numero15, Numero16, Numero17, Numero18, Numero19, Numero20, Numero21, Numero22, Numero23, Numero24, Numero25, Numero26, Numero27, Numero28, Numero29, Numero30, Imagen1, Imagen2, Check1, Numero31, Numero32, Numero33, Numero34, Numero35, Numero36, Numero37, Numero38, Numero39, Numero40, Numero41, Numero42, Numero43, Numero44, Numero45, Numero46, Numero47, Numero48, Numero49, Numero50, Numero51, Numero52, Numero53, Numero54, Numero55, Numero56, Numero57, Numero58, Numero59, Numero60, Numero61, Numero62, Numero63, Numero64, Numero65, Numero66}
            rowDetalleRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowDetalleRow)
            Return rowDetalleRow
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Overridable Function GetEnumerator() As Global.System.Collections.IEnumerator Implements Global.System.Collections.IEnumerable.GetEnumerator
            Return Me.Rows.GetEnumerator
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As DetalleDataTable = CType(MyBase.Clone,DetalleDataTable)
            cln.InitVars
            Return cln
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New DetalleDataTable()
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Friend Sub InitVars()
            Me.columnCampo1 = MyBase.Columns("Campo1")
            Me.columnCampo2 = MyBase.Columns("Campo2")
            Me.columnCampo3 = MyBase.Columns("Campo3")
            Me.columnCampo4 = MyBase.Columns("Campo4")
            Me.columnCampo5 = MyBase.Columns("Campo5")
            Me.columnCampo6 = MyBase.Columns("Campo6")
            Me.columnCampo7 = MyBase.Columns("Campo7")
            Me.columnCampo8 = MyBase.Columns("Campo8")
            Me.columnCampo9 = MyBase.Columns("Campo9")
            Me.columnCampo10 = MyBase.Columns("Campo10")
            Me.columnCampo11 = MyBase.Columns("Campo11")
            Me.columnCampo12 = MyBase.Columns("Campo12")
            Me.columnCampo13 = MyBase.Columns("Campo13")
            Me.columnCampo14 = MyBase.Columns("Campo14")
            Me.columnCampo15 = MyBase.Columns("Campo15")
            Me.columnCampo16 = MyBase.Columns("Campo16")
            Me.columnCampo17 = MyBase.Columns("Campo17")
            Me.columnCampo18 = MyBase.Columns("Campo18")
            Me.columnCampo19 = MyBase.Columns("Campo19")
            Me.columnCampo20 = MyBase.Columns("Campo20")
            Me.columnCampo21 = MyBase.Columns("Campo21")
            Me.columnCampo22 = MyBase.Columns("Campo22")
            Me.columnCampo23 = MyBase.Columns("Campo23")
            Me.columnCampo24 = MyBase.Columns("Campo24")
            Me.columnCampo25 = MyBase.Columns("Campo25")
            Me.columnCampo26 = MyBase.Columns("Campo26")
            Me.columnCampo27 = MyBase.Columns("Campo27")
            Me.columnCampo28 = MyBase.Columns("Campo28")
            Me.columnCampo29 = MyBase.Columns("Campo29")
            Me.columnCampo30 = MyBase.Columns("Campo30")
            Me.columnNumero1 = MyBase.Columns("Numero1")
            Me.columnNumero2 = MyBase.Columns("Numero2")
            Me.columnNumero3 = MyBase.Columns("Numero3")
            Me.columnNumero4 = MyBase.Columns("Numero4")
            Me.columnNumero5 = MyBase.Columns("Numero5")
            Me.columnNumero6 = MyBase.Columns("Numero6")
            Me.columnNumero7 = MyBase.Columns("Numero7")
            Me.columnNumero8 = MyBase.Columns("Numero8")
            Me.columnNumero9 = MyBase.Columns("Numero9")
            Me.columnNumero10 = MyBase.Columns("Numero10")
            Me.columnNumero11 = MyBase.Columns("Numero11")
            Me.columnNumero12 = MyBase.Columns("Numero12")
            Me.columnNumero13 = MyBase.Columns("Numero13")
            Me.columnNumero14 = MyBase.Columns("Numero14")
            Me.columnNumero15 = MyBase.Columns("Numero15")
            Me.columnNumero16 = MyBase.Columns("Numero16")
            Me.columnNumero17 = MyBase.Columns("Numero17")
            Me.columnNumero18 = MyBase.Columns("Numero18")
            Me.columnNumero19 = MyBase.Columns("Numero19")
            Me.columnNumero20 = MyBase.Columns("Numero20")
            Me.columnNumero21 = MyBase.Columns("Numero21")
            Me.columnNumero22 = MyBase.Columns("Numero22")
            Me.columnNumero23 = MyBase.Columns("Numero23")
            Me.columnNumero24 = MyBase.Columns("Numero24")
            Me.columnNumero25 = MyBase.Columns("Numero25")
            Me.columnNumero26 = MyBase.Columns("Numero26")
            Me.columnNumero27 = MyBase.Columns("Numero27")
            Me.columnNumero28 = MyBase.Columns("Numero28")
            Me.columnNumero29 = MyBase.Columns("Numero29")
            Me.columnNumero30 = MyBase.Columns("Numero30")
            Me.columnImagen1 = MyBase.Columns("Imagen1")
            Me.columnImagen2 = MyBase.Columns("Imagen2")
            Me.columnCheck1 = MyBase.Columns("Check1")
            Me.columnNumero31 = MyBase.Columns("Numero31")
            Me.columnNumero32 = MyBase.Columns("Numero32")
            Me.columnNumero33 = MyBase.Columns("Numero33")
            Me.columnNumero34 = MyBase.Columns("Numero34")
            Me.columnNumero35 = MyBase.Columns("Numero35")
            Me.columnNumero36 = MyBase.Columns("Numero36")
            Me.columnNumero37 = MyBase.Columns("Numero37")
            Me.columnNumero38 = MyBase.Columns("Numero38")
            Me.columnNumero39 = MyBase.Columns("Numero39")
            Me.columnNumero40 = MyBase.Columns("Numero40")
            Me.columnNumero41 = MyBase.Columns("Numero41")
            Me.columnNumero42 = MyBase.Columns("Numero42")
            Me.columnNumero43 = MyBase.Columns("Numero43")
            Me.columnNumero44 = MyBase.Columns("Numero44")
            Me.columnNumero45 = MyBase.Columns("Numero45")
            Me.columnNumero46 = MyBase.Columns("Numero46")
            Me.columnNumero47 = MyBase.Columns("Numero47")
            Me.columnNumero48 = MyBase.Columns("Numero48")
            Me.columnNumero49 = MyBase.Columns("Numero49")
            Me.columnNumero50 = MyBase.Columns("Numero50")
            Me.columnNumero51 = MyBase.Columns("Numero51")
            Me.columnNumero52 = MyBase.Columns("Numero52")
            Me.columnNumero53 = MyBase.Columns("Numero53")
            Me.columnNumero54 = MyBase.Columns("Numero54")
            Me.columnNumero55 = MyBase.Columns("Numero55")
            Me.columnNumero56 = MyBase.Columns("Numero56")
            Me.columnNumero57 = MyBase.Columns("Numero57")
            Me.columnNumero58 = MyBase.Columns("Numero58")
            Me.columnNumero59 = MyBase.Columns("Numero59")
            Me.columnNumero60 = MyBase.Columns("Numero60")
            Me.columnNumero61 = MyBase.Columns("Numero61")
            Me.columnNumero62 = MyBase.Columns("Numero62")
            Me.columnNumero63 = MyBase.Columns("Numero63")
            Me.columnNumero64 = MyBase.Columns("Numero64")
            Me.columnNumero65 = MyBase.Columns("Numero65")
            Me.columnNumero66 = MyBase.Columns("Numero66")
        End Sub
        
    End Class
    
End Class
