Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The project's resources: the layer mapping table (handle, then one layer name per year
    ''' column), under both of the names that the code reads it by.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("RALVOTIA.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property UKIE_Layer_Handles() As String
            Get
                Return ResourceManager.GetString("UKIE_Layer_Handles")
            End Get
        End Property

        Friend ReadOnly Property SYSATIX_Layer_Handles() As String
            Get
                Return ResourceManager.GetString("SYSATIX_Layer_Handles")
            End Get
        End Property
    End Module
End Namespace
