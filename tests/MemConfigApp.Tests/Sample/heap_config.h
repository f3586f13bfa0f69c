#ifndef __HEAP_CONFIG_H__
#define __HEAP_CONFIG_H__
#define APP_ATT_MTU_MAX (64)
#define APP_BONDED_DEVICES_MAX (4)
#define APP_L2CAP_CHANNELS (1)
#define APP_L2CAP_MPS (50)
/* Data RAM : Single Bank (16KB)*/
#define APP_HEAP_SIZE (2000)
#endif /* __HEAP_CONFIG_H__ */
