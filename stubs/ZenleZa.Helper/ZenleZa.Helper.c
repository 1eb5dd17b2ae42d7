/* Stand-in for ZenleZa.Helper.dll, the vendor's native helper of the Courier transfer command line
   (041 Authorization), which can't be had here. It exports by ordinal the two functions the
   configuration's password needs: #1 encrypts a password into the text a configuration holds,
   #2 decrypts that text back. The cipher is this stand-in's own: a random 4-byte salt seeds a
   keystream that is XOR-ed over the password and a check byte, all written as upper-case hex.
   A text that isn't one of its own decrypts to "". Each answer stays valid until the next call. */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>
#include <unistd.h>

const char *Enc(const char *input) __asm__("\"#1\"");
const char *Dec(const char *input) __asm__("\"#2\"");

static char *answer;

static const char *keep(char *text)
{
    free(answer);
    answer = text;
    return answer;
}

/* The next byte of the keystream (xorshift32 over the salt). */
static uint8_t next_key(uint32_t *state)
{
    uint32_t x = *state ? *state : 0x9E3779B9u;
    x ^= x << 13;
    x ^= x >> 17;
    x ^= x << 5;
    *state = x;
    return (uint8_t)(x >> 24);
}

static uint32_t random_salt(void)
{
    uint32_t salt = 0;
    FILE *f = fopen("/dev/urandom", "rb");
    if (f == NULL || fread(&salt, sizeof(salt), 1, f) != 1)
        salt = (uint32_t)time(NULL) ^ (uint32_t)getpid() << 16;
    if (f != NULL)
        fclose(f);
    return salt;
}

static int hex_value(char c)
{
    if (c >= '0' && c <= '9') return c - '0';
    if (c >= 'A' && c <= 'F') return c - 'A' + 10;
    if (c >= 'a' && c <= 'f') return c - 'a' + 10;
    return -1;
}

const char *Enc(const char *input)
{
    size_t n, i;
    uint32_t salt, state;
    uint8_t check = 0;
    char *out;

    if (input == NULL)
        input = "";
    n = strlen(input);
    out = malloc(2 * (4 + n + 1) + 1);
    if (out == NULL)
        return "";
    salt = random_salt();
    state = salt;
    for (i = 0; i < 4; i++)
        sprintf(out + 2 * i, "%02X", (unsigned)(salt >> (8 * i)) & 0xFF);
    for (i = 0; i < n; i++)
    {
        check += (uint8_t)input[i];
        sprintf(out + 8 + 2 * i, "%02X", (uint8_t)input[i] ^ next_key(&state));
    }
    sprintf(out + 8 + 2 * n, "%02X", check ^ next_key(&state));
    return keep(out);
}

const char *Dec(const char *input)
{
    size_t len, n, i;
    uint32_t salt = 0, state;
    uint8_t bytes[4096], check = 0;
    char *out;

    if (input == NULL || (len = strlen(input)) % 2 != 0 || len < 10 || len / 2 > sizeof(bytes))
        return keep(calloc(1, 1));
    for (i = 0; i < len / 2; i++)
    {
        int hi = hex_value(input[2 * i]), lo = hex_value(input[2 * i + 1]);
        if (hi < 0 || lo < 0)
            return keep(calloc(1, 1));
        bytes[i] = (uint8_t)(hi << 4 | lo);
    }
    for (i = 0; i < 4; i++)
        salt |= (uint32_t)bytes[i] << (8 * i);
    state = salt;
    n = len / 2 - 5;
    out = malloc(n + 1);
    if (out == NULL)
        return "";
    for (i = 0; i < n; i++)
    {
        out[i] = (char)(bytes[4 + i] ^ next_key(&state));
        check += (uint8_t)out[i];
    }
    out[n] = '\0';
    if ((uint8_t)(bytes[4 + n] ^ next_key(&state)) != check || strlen(out) != n)
        out[0] = '\0';
    return keep(out);
}
