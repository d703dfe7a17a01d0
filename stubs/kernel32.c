/* Stand-in for kernel32's GetDriveTypeA, a Windows API that Mono cannot load here. Mono finds it
   as libkernel32.so beside the exe; the build compiles this file there. It is C because a native
   library cannot be Visual Basic. It tells the drive type of a root folder from statfs. */
#include <sys/vfs.h>

#define DRIVE_NO_ROOT_DIR 1
#define DRIVE_FIXED 3
#define DRIVE_REMOTE 4
#define DRIVE_CDROM 5
#define DRIVE_RAMDISK 6

int GetDriveTypeA(const char *root)
{
    struct statfs info;
    if (root == 0 || statfs(root, &info) != 0)
        return DRIVE_NO_ROOT_DIR;
    switch ((unsigned long)info.f_type) {
    case 0x6969:     /* NFS */
    case 0xFF534D42: /* CIFS */
    case 0xFE534D42: /* SMB2 */
    case 0x517B:     /* SMB */
        return DRIVE_REMOTE;
    case 0x9660:     /* ISO9660 */
    case 0x15013346: /* UDF */
        return DRIVE_CDROM;
    case 0x01021994: /* tmpfs */
    case 0x858458F6: /* ramfs */
        return DRIVE_RAMDISK;
    default:
        return DRIVE_FIXED;
    }
}
