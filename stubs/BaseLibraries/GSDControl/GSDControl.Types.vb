' Stand-in for the maker's GSDControl library: the types 001 names, before their members are written.

Namespace GSDControl
    Public Class PermissionView
        Public Class MoreInfoProperty
        End Class
        Public Class DisplayProperty
        End Class
        Public Enum StatusCodeEnum
            LimitedUsagePermission
        End Enum
    End Class
    Public Enum CounterTypeEnum
        All
        Area
        Checkpoint
        Gate
        Layout
        Turnstile
        Venue
    End Enum
    Public Class CounterView
    End Class
    Public Enum DataCarrierStatusEnum
        OK
        Blocked
        BlockedApplication
        Incomplete
        IsPrintedBlocked
        None
    End Enum
    Public Class GRideFilter
    End Class
    Public Class GRideView
    End Class
    Public Class GGSDControl
    End Class
    Public Class GAccessControl
        Public Enum AccessControlFeaturesEnum
            ReloadingByCard
            BLClientCode
            BLUpid
            GAC_Blocking
            GAC_CheckPermissionBlockEvent
            GifGiftAttributeByCard
            ModifyOrderVoucherEndDate
        End Enum
        Public Enum AccessControlTypeEnum
            SD370
            BarCode
            eGACAutoCashDesk
            MagneticStripe
            Reader
            Unknown
        End Enum
        Public Enum EncodingModeEnum
            BarCode
        End Enum
    End Class
    Public Class GProductFilter
    End Class
    Public Class PaylaterView
    End Class
    Public Class GCollectionGRideView
    End Class
    Public Class GGSD370
    End Class
    Public Class GSDGlobal
    End Class
    Public Class DataCarrierIdView
    End Class
    Public Class GPermissionCollection
    End Class
    Public Class GProductView
    End Class
    Public Class GSDControl
    End Class
    Public Class IReaderPermission
        Public Class ReadPermissionData
        End Class
    End Class
    Public Class ValidationView
    End Class
End Namespace
