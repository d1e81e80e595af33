Imports _Comunes

Namespace _Apunte

    ''' <summary>Base de las clases que trabajan sobre una base de datos.</summary>
    <Serializable>
    Public Class cClaseBaseConBd
        Protected pBaseDatos As cbasedatos

        Public Overridable ReadOnly Property BaseDatos As cbasedatos
            Get
                Return pBaseDatos
            End Get
        End Property
    End Class

    ''' <summary>Base de las clases que trabajan sobre el área común de la sesión.</summary>
    <Serializable>
    Public Class cClaseBaseConCCom
        Inherits cClaseBaseConBd
        Private pCom As cComunArea

        Public Property MiCom As cComunArea
            Get
                Return pCom
            End Get
            Set(ByVal value As cComunArea)
                pCom = value
                pBaseDatos = value.BaseDatos
            End Set
        End Property
    End Class

End Namespace
