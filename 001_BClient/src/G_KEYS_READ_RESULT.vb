Public Enum G_KEYS_READ_RESULT As Short
    G_KEYS_READ_CRYPTOAPI_ERR = -1
    G_KEYS_READ_OK = 0
    G_KEYS_READ_USER_CANCEL = 1

    ' here we have errors and strange occurrences
    G_KEYS_READ_NOT_FOUND_PUBLIC = 2
    G_KEYS_READ_NOT_FOUND_PRIVATE = 3
    G_KEYS_READ_MAX = 4
End Enum
