#!/bin/sh
# A package installer sent by the task "Install package".
echo installed > /tmp/installed
