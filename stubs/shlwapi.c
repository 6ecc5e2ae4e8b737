/*
 * Stand-in for shlwapi.dll's StrCmpLogicalW, which does not exist off Windows.
 * Built into libshlwapi.so, which Mono loads for DllImport("shlwapi.dll").
 * Compares two UTF-16 strings: runs of digits compare as numbers ("file2" before "file10"),
 * other characters ignoring case. Returns -1, 0 or 1.
 */
#include <stdint.h>
#include <wctype.h>

static int is_digit(uint16_t c) { return c >= '0' && c <= '9'; }

int StrCmpLogicalW(const uint16_t *x, const uint16_t *y)
{
    while (*x && *y) {
        if (is_digit(*x) && is_digit(*y)) {
            const uint16_t *end_x, *end_y;
            while (*x == '0') x++;
            while (*y == '0') y++;
            for (end_x = x; is_digit(*end_x); end_x++) ;
            for (end_y = y; is_digit(*end_y); end_y++) ;
            if (end_x - x != end_y - y) return end_x - x < end_y - y ? -1 : 1;
            for (; x < end_x; x++, y++)
                if (*x != *y) return *x < *y ? -1 : 1;
            continue;
        }
        wint_t lower_x = towlower(*x), lower_y = towlower(*y);
        if (lower_x != lower_y) return lower_x < lower_y ? -1 : 1;
        x++;
        y++;
    }
    return *x ? 1 : *y ? -1 : 0;
}
