/* Stand-in for smplmapi.dll's MapiCompose, which hands a message to the mail client. Here the
 * message goes to an outbox folder named by the environment variable ZALRATIX_OUTBOX (by default
 * ~/zalratix-outbox): one new folder a message, holding message.txt (subject, body and the
 * attachment names) and a copy of each attachment, since the caller deletes them as soon as this
 * returns. attach_paths is a semicolon-separated list, whose paths take "\" as a separator, as
 * on Windows. Returns 0 on success. */
#include <errno.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <time.h>

static int copy_file(const char *from, const char *to)
{
    char buf[65536];
    size_t n;
    FILE *in = fopen(from, "rb"), *out;
    if (!in) return -1;
    out = fopen(to, "wb");
    if (!out) {
        fclose(in);
        return -1;
    }
    while ((n = fread(buf, 1, sizeof buf, in)) > 0) fwrite(buf, 1, n, out);
    fclose(in);
    return fclose(out);
}

int MapiCompose(const char *subject, const char *body, const char *attach_paths)
{
    char outbox[2048], dir[2400], file[4096], *paths, *p, *name;
    const char *env = getenv("ZALRATIX_OUTBOX");
    FILE *msg;
    int i;

    if (env && *env) snprintf(outbox, sizeof outbox, "%s", env);
    else snprintf(outbox, sizeof outbox, "%s/zalratix-outbox", getenv("HOME") ? getenv("HOME") : ".");
    if (mkdir(outbox, 0777) != 0 && errno != EEXIST) return 1;
    for (i = 0;; i++) {
        snprintf(dir, sizeof dir, "%s/%ld-%d", outbox, (long)time(NULL), i);
        if (mkdir(dir, 0777) == 0) break;
        if (errno != EEXIST) return 1;
    }

    snprintf(file, sizeof file, "%s/message.txt", dir);
    msg = fopen(file, "w");
    if (!msg) return 1;
    fprintf(msg, "Subject: %s\n\n%s\n\nAttachments:\n", subject ? subject : "", body ? body : "");
    paths = strdup(attach_paths ? attach_paths : "");
    for (p = paths; *p; p++)
        if (*p == '\\') *p = '/';
    for (p = strtok(paths, ";"); p; p = strtok(NULL, ";")) {
        if (!*p) continue;
        name = strrchr(p, '/');
        name = name ? name + 1 : p;
        snprintf(file, sizeof file, "%s/%s", dir, name);
        fprintf(msg, "%s%s\n", name, copy_file(p, file) == 0 ? "" : " (missing)");
    }
    free(paths);
    fclose(msg);
    return 0;
}
