'------------------------------------------------------------------------------
' The strongly typed access to Resources.resx, as the resource designer writes it.
'------------------------------------------------------------------------------

Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' A strongly-typed resource class, for looking up localized strings, etc.
    ''' </summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        ''' <summary>
        ''' Returns the cached ResourceManager instance used by this class.
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("PelveTec.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        ''' <summary>
        ''' Overrides the current thread's CurrentUICulture property for all
        ''' resource lookups using this strongly typed resource class.
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        ''' <summary>
        ''' A club's sample vote file.
        ''' </summary>
        Friend ReadOnly Property VoteSampleClub() As String
            Get
                Return ResourceManager.GetString("VoteSampleClub", resourceCulture)
            End Get
        End Property

        ''' <summary>
        ''' A club's sample vote file with several vote cards for each match.
        ''' </summary>
        Friend ReadOnly Property VoteSampleClubMultipleVoteCards() As String
            Get
                Return ResourceManager.GetString("VoteSampleClubMultipleVoteCards", resourceCulture)
            End Get
        End Property

        ''' <summary>
        ''' A league's sample vote file.
        ''' </summary>
        Friend ReadOnly Property VoteSampleLeague() As String
            Get
                Return ResourceManager.GetString("VoteSampleLeague", resourceCulture)
            End Get
        End Property

        ''' <summary>
        ''' The player file of the league's sample vote file.
        ''' </summary>
        Friend ReadOnly Property VoteSampleLeaguePlayers() As String
            Get
                Return ResourceManager.GetString("VoteSampleLeaguePlayers", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
