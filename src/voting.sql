CREATE TABLE admin_login (user_id INTEGER PRIMARY KEY, user_name TEXT, user_password TEXT, deleted INTEGER DEFAULT 0);
CREATE TABLE voter_master (voter_id INTEGER PRIMARY KEY, voter_name TEXT, voter_user_name TEXT, voter_pin TEXT, deleted INTEGER DEFAULT 0);
