/*
 * Stand-in for matrix32.dll, the driver library of the copy-protection dongle that
 * FennoZa/src/MTXDongle.vb talks to (Private Declare Function ... Lib "matrix32.dll").
 * Mono loads it as libmatrix32.so from the assembly's folder.
 *
 * There is no dongle here, and this library finds none: Dongle_Count gives 0 and every
 * read, write, serial-number and decrypt call fails without touching the caller's data.
 * So MTXDongle.InitDongle reports Demo and IsDongleOK is False. It holds no key and no data.
 *
 * Only the functions the VB code calls are here. VB Short = int16, Integer = int32,
 * ByRef Integer = int32 pointer; Declare uses the platform's default (cdecl) convention.
 */
#include <stdint.h>

#define MX_NO_DONGLE ((int16_t)-1)   /* failure code of this stand-in: no dongle present */

/* Init_MatrixAPI() As Short */
int16_t Init_MatrixAPI(void) { return 0; }

/* Release_MatrixAPI() As Short */
int16_t Release_MatrixAPI(void) { return 0; }

/* Dongle_Count(ByVal DNG_Port As Short) As Short: no dongle on any port. */
int16_t Dongle_Count(int16_t port) { (void)port; return 0; }

/* Dongle_ReadData(ByVal UserCode As Integer, ByRef DataIn As Integer, ByVal MaxVar As Short,
 *                 ByVal DNG_Nummer As Short, ByVal DNG_Port As Short) As Short */
int16_t Dongle_ReadData(int32_t user, int32_t *data, int16_t maxvar, int16_t nr, int16_t port)
{
    (void)user; (void)data; (void)maxvar; (void)nr; (void)port;
    return MX_NO_DONGLE;
}

/* Dongle_ReadDataEx(ByVal UserCode As Integer, ByRef DataIn As Integer, ByVal Fpos As Short,
 *                   ByVal MaxVar As Short, ByVal DNG_Nummer As Short, ByVal DNG_Port As Short) As Short */
int16_t Dongle_ReadDataEx(int32_t user, int32_t *data, int16_t fpos, int16_t maxvar, int16_t nr, int16_t port)
{
    (void)user; (void)data; (void)fpos; (void)maxvar; (void)nr; (void)port;
    return MX_NO_DONGLE;
}

/* Dongle_WriteDataEx(ByVal UserCode As Integer, ByRef DataOut As Integer, ByVal Fpos As Short,
 *                    ByVal MaxVar As Short, ByVal DNG_Nummer As Short, ByVal DNG_Port As Short) As Short */
int16_t Dongle_WriteDataEx(int32_t user, int32_t *data, int16_t fpos, int16_t maxvar, int16_t nr, int16_t port)
{
    (void)user; (void)data; (void)fpos; (void)maxvar; (void)nr; (void)port;
    return MX_NO_DONGLE;
}

/* Dongle_ReadSerNr(ByVal UserCode As Integer, ByVal DNG_Nummer As Short, ByVal DNG_Port As Short) As Integer */
int32_t Dongle_ReadSerNr(int32_t user, int16_t nr, int16_t port)
{
    (void)user; (void)nr; (void)port;
    return MX_NO_DONGLE;
}

/* Dongle_DecryptData(ByVal UserCode As Integer, ByRef DataBlock As Integer,
 *                    ByVal DNG_Nummer As Short, ByVal DNG_Port As Short) As Short
 * Fails and leaves the block as it is, so the caller's comparison never matches. */
int16_t Dongle_DecryptData(int32_t user, int32_t *block, int16_t nr, int16_t port)
{
    (void)user; (void)block; (void)nr; (void)port;
    return MX_NO_DONGLE;
}
