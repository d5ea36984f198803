' Names how web requests choose a proxy: the Windows setting, no proxy, or manual settings with or
' without authentication.
Namespace WWW
Public Enum ProxyType
    UseWindowsProxy
    UseNoProxy
    UseManualProxy
    UseManualProxyWithAuthentication
End Enum
End Namespace
