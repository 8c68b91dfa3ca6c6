Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' Strongly typed access to the strings in Resources.resx.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        ''' <summary>System name shown in window titles.</summary>
        Friend ReadOnly Property Title() As String
            Get
                Return ResourceManager.GetString("Title", resourceCulture)
            End Get
        End Property

        ''' <summary>"True": use the executable's own config file instead of searching for Mirenia.exe.config.</summary>
        Friend ReadOnly Property DefaultConfigUse() As String
            Get
                Return ResourceManager.GetString("DefaultConfigUse", resourceCulture)
            End Get
        End Property

        ''' <summary>T-SQL CREATE TABLE of the Exclusion (person lock) table.</summary>
        Friend ReadOnly Property CreateExclusion_SQL() As String
            Get
                Return ResourceManager.GetString("CreateExclusion_SQL", resourceCulture)
            End Get
        End Property

        ''' <summary>Jet CREATE TABLE of the Exclusion (person lock) table.</summary>
        Friend ReadOnly Property CreateExclusion_MDB() As String
            Get
                Return ResourceManager.GetString("CreateExclusion_MDB", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
