Namespace Enums

    ''' <summary>A member's value is the StateId of its MarriageState row.</summary>
    Public Enum MarriageStates
        None = 0
        Texas = 1
        Oklahoma = 2
        Louisiana = 3
        NewMexico = 4
    End Enum

    Public Enum FieldValidationContexts
        InitialAdd
        Edit
    End Enum

    Public Enum RevenueAccountTypes
        Revenue
        Escrow
    End Enum

End Namespace
