#!/usr/bin/env bash
# Starts the local MariaDB on 127.0.0.1 unless it is already running.
mysqladmin -u root status >/dev/null 2>&1 && exit 0
mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld
(mysqld_safe --bind-address=127.0.0.1 >/dev/null 2>&1 &)
for i in $(seq 60); do mysqladmin -u root status >/dev/null 2>&1 && exit 0; sleep 1; done
echo "MariaDB did not start" >&2; exit 1
