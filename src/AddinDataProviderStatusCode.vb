''' <summary>
''' Status code compared with s_AddinDataProviderStatus; MS_OK is the provider's Ready state.
''' </summary>
Public Enum AddinDataProviderStatusCode
    MS_OK = DataProviderStatus.Ready
End Enum
