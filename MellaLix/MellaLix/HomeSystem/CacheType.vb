' Names two cache kinds, Wireless and Online, with fixed values.
Namespace MellaLix.HomeSystem
Friend Enum CacheType
    Wireless = 32
    Online = 4
End Enum
End Namespace
