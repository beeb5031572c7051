/*
 * STAND-IN for the vendor's native key libraries VFD_Lib_x64.dll (CreateKey) and
 * VFD_Lib2_x64.dll (CreateKey2), which can't be had here. Both derive the 16-byte AES key from
 * the 16-byte IV, each by an algorithm of this stand-in's own (not the maker's). The build
 * installs this one library under both names, as libVFD_Lib_x64.so and libVFD_Lib2_x64.so, where
 * Mono finds them for the names in Class_Decrypt's Declare statements. The packer and the drive
 * stand-in use the same keys.
 */
#include <stdint.h>

static void derive_key(const uint8_t *iv, uint8_t *key, uint8_t seed)
{
    uint8_t x = seed;
    int i;

    for (i = 0; i < 16; i++) {
        x = (uint8_t)(x * 31u + iv[i] + (uint8_t)i);
        key[i] = (uint8_t)(x ^ iv[15 - i] ^ (uint8_t)(seed << (i & 3)));
    }
}

/* Key of the encrypted VFD.INFO part. */
void CreateKey(const uint8_t *iv, uint8_t *key)
{
    derive_key(iv, key, 0x5Au);
}

/* Key of the firmware blocks. */
void CreateKey2(const uint8_t *iv, uint8_t *key)
{
    derive_key(iv, key, 0xA5u);
}
