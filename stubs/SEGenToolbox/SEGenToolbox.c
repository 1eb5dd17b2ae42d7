/* Stand-in for SEGenToolbox.dll (and SEGenToolbox_x64.dll), the vendor's native helper library for
   the device login, which can't be had here. The start of MelbeZo and of the IED Configurator
   (050's InitClass) loads it from the program folder and keeps it loaded. The Courier engine
   wrapper (002) and the IEC 103 telegram layer (081) import by ordinal what the login's hashing
   calls: #2 the SHA-256 of a text followed by a salt, written as 64 lower-case hex digits, and #9
   a string of random letters. The hashing and the random bytes come from OpenSSL's libcrypto.
   Each returns 0 on success. */
#include <stdint.h>
#include <stdio.h>
#include <string.h>
#include <openssl/rand.h>
#include <openssl/evp.h>

uint32_t cs_crypto_sha256_with_salt(const char *data, uint32_t dataSize, const char *salt, char *hashedString) __asm__("\"#2\"");
uint32_t cs_crypto_generateRandomAlphaString(char *buffer, uint32_t size) __asm__("\"#9\"");

/* The SHA-256 of the data's first dataSize bytes followed by the salt, written into out as 64 hex
   digits and a terminator. */
uint32_t cs_crypto_sha256_with_salt(const char *data, uint32_t dataSize, const char *salt, char *out)
{
    unsigned char digest[EVP_MAX_MD_SIZE];
    unsigned int length = 0, i;
    EVP_MD_CTX *ctx;
    int ok;

    if ((data == NULL && dataSize > 0) || salt == NULL || out == NULL || (ctx = EVP_MD_CTX_new()) == NULL)
        return 1;
    ok = EVP_DigestInit_ex(ctx, EVP_sha256(), NULL)
        && EVP_DigestUpdate(ctx, data, dataSize)
        && EVP_DigestUpdate(ctx, salt, strlen(salt))
        && EVP_DigestFinal_ex(ctx, digest, &length);
    EVP_MD_CTX_free(ctx);
    if (!ok)
        return 1;
    for (i = 0; i < length; i++)
        sprintf(out + 2 * i, "%02x", digest[i]);
    return 0;
}

uint32_t cs_crypto_generateRandomAlphaString(char *buffer, uint32_t size)
{
    static const char letters[] = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz";
    unsigned char bytes[256];
    uint32_t i;
    if (buffer == NULL || size > sizeof(bytes) || RAND_bytes(bytes, (int)size) != 1)
        return 1;
    for (i = 0; i < size; i++)
        buffer[i] = letters[bytes[i] % (sizeof(letters) - 1)];
    buffer[size] = '\0';
    return 0;
}
