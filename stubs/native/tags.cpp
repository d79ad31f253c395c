/* Stand-in for tags.dll, the BASS tag-reading add-on (Windows only, not served): TAGS_Read
 * formats the tags of a stream's file, read with Debian's TagLib, in the "%XXXX" format
 * strings the project passes (%TITL %ARTI %ALBM %GNRE %YEAR %CMNT %TRCK %COMP %COPY and
 * %IFV1(test,text)). TagLib's C++ API is used because its C API has no composer or copyright. */
#include "bass_stub.h"
#include <taglib/fileref.h>
#include <taglib/tpropertymap.h>
#include <cstring>
#include <string>

static thread_local std::string g_result, g_error;

static std::string field(const TagLib::PropertyMap &p, const char *key)
{
    if (!p.contains(key) || p[key].isEmpty()) return "";
    std::string s = p[key].front().to8Bit(true);
    if (!strcmp(key, "DATE") && s.size() > 4) s.resize(4);                                /* year only */
    if (!strcmp(key, "TRACKNUMBER") && s.find('/') != std::string::npos) s.resize(s.find('/')); /* "3/12" */
    return s;
}

static const char *const g_codes[][2] = {
    {"TITL", "TITLE"}, {"ARTI", "ARTIST"}, {"ALBM", "ALBUM"}, {"GNRE", "GENRE"}, {"YEAR", "DATE"},
    {"CMNT", "COMMENT"}, {"TRCK", "TRACKNUMBER"}, {"COMP", "COMPOSER"}, {"COPY", "COPYRIGHT"}};

/* Formats fmt from pos up to a ',' or ')' at this level (inside a function's arguments) or
 * the end. */
static std::string format(const TagLib::PropertyMap &p, const std::string &fmt, size_t &pos, bool arg)
{
    std::string out;
    while (pos < fmt.size()) {
        char ch = fmt[pos];
        if (arg && (ch == ',' || ch == ')')) break;
        if (ch != '%') { out += ch; pos++; continue; }
        if (fmt.compare(pos, 2, "%%") == 0) { out += '%'; pos += 2; continue; }
        if (fmt.compare(pos, 6, "%IFV1(") == 0) {
            pos += 6;
            std::string test = format(p, fmt, pos, true);
            if (pos < fmt.size() && fmt[pos] == ',') pos++;
            std::string text = format(p, fmt, pos, true);
            if (pos < fmt.size() && fmt[pos] == ')') pos++;
            if (!test.empty()) out += text;
            continue;
        }
        bool known = false;
        for (auto &c : g_codes)
            if (fmt.compare(pos + 1, 4, c[0]) == 0) { out += field(p, c[1]); pos += 5; known = true; break; }
        if (!known) { out += ch; pos++; }
    }
    return out;
}

extern "C" BASSDEF const char *TAGS_Read(DWORD handle, const char *fmt)
{
    BASS_CHANNELINFO ci;
    g_result.clear();
    if (!BASS_ChannelGetInfo(handle, &ci) || !ci.filename) {
        g_error = "invalid handle or no file";
        return g_result.c_str();
    }
    TagLib::FileRef f(ci.filename);
    if (f.isNull()) {
        g_error = "file has no readable tags";
        return g_result.c_str();
    }
    size_t pos = 0;
    g_result = format(f.file()->properties(), fmt ? fmt : "", pos, false);
    g_error.clear();
    return g_result.c_str();
}

extern "C" BASSDEF const char *TAGS_GetLastErrorDesc(void) { return g_error.c_str(); }

extern "C" BASSDEF DWORD TAGS_GetVersion(void) { return 18; }
