Imports QuaneRexDaisyPlayer.DaisyReader.Strings
Imports System.Runtime.InteropServices
Imports QuaneRexDaisyPlayer.DaisyReader.Player

Namespace DaisyReader.Strings
    ''' <summary>
    ''' Holds every English message the player speaks or shows in braille, as public fields filled
    ''' in by the constructor. The text is fixed in code, so changing a message means changing this
    ''' file.
    ''' </summary>
    Public Class DaisyStrings
        Inherits StringContainer

        ''' <summary>
        ''' The constructor is the only code that sets these texts. Each New call builds a separate
        ''' instance with the full English set. Later edits to one instance's fields do not reach
        ''' any other instance.
        ''' </summary>
        Public Sub New()
            ' MyBase.New runs before any assignment below, so anything the base constructor does
            ' sees all these fields as Nothing.
            MyBase.New()
            ' Each field declared below gets its text here. A field added without an assignment
            ' stays Nothing.
            msg_start_highlight_bookmark = "Start hightlight bookmark"
            ' msg_found, msg_not_found and msg_finding are three separate texts. Together they
            ' cover a search in progress and its two outcomes.
            msg_found = "Found"
            msg_audio_note_list = "Audio note list"
            msg_record_audio_bookmark = "Record Audio bookmark"
            ' msg_loading_book has a spoken-style "please wait" tail. msg_book_loaded is its
            ' separate completion text, so the in-progress and finished states can be changed
            ' independently.
            msg_loading_book = "Loading book, please wait"
            ' The speed texts are msg_normal_speed, msg_speed, msg_speed_up and msg_speed_down.
            ' Volume and tone follow the same pattern with a plain label plus "up" and "down"
            ' forms.
            msg_normal_speed = "Normal speed"
            msg_beat = "Beat"
            msg_next_chapter = "Next chapter"
            msg_say_cur_line = "Say current line"
            ' October is one of twelve month names assigned in no calendar order. January through
            ' December each appear exactly once, so a new month field is never needed. Renaming
            ' one means finding it by name, not by position.
            msg_october = "October"
            ' Book return has four texts: this waiting form, msg_returning_book without "please
            ' wait", msg_book_returned for success and msg_error_returning_book for failure.
            msg_returning_book_wait = "Returning book, please wait"
            msg_volume_up = "Volume up"
            msg_current_pos = "Current position"
            ' This text is a full sentence with its own closing period and names the Eject key. It
            ' matches msg_eject, so a renamed Eject key calls for both texts to change.
            msg_card_unsafely_removed = "Card unsafely removed. Please press Eject before removing."
            msg_previous_word = "Previous word"
            msg_tone_up = "Tone up"
            msg_volume_down = "Volume down"
            msg_processing = "Processing"
            msg_next_book = "Next book"
            msg_remove_highlight = "Remove highlight"
            ' The number words here, together with msg_hundred, msg_thousand, msg_ten_thousand and
            ' msg_million below, are kept as separate entries. Any change must keep the whole set.
            msg_one_hundred = "One hundred"
            ' Fast forward and rewind each have a started and a stopped text. The rewind pair is
            ' msg_rew_started and msg_rew_stopped, while msg_fast_rewind holds just "Rewind".
            msg_ff_started = "Fast forward started"
            msg_internal = "Internal"
            ' The text is title-cased as "No Speech". Most other two-word labels here capitalise
            ' only the first word.
            msg_no_speech = "No Speech"
            msg_remove_all_textnotes = "Remove all text notes"
            msg_hundred = "Hundred"
            msg_line = "Line"
            msg_goto_page = "Go to page"
            ' msg_wrong_ipp_version and msg_unsupported_ipp are two distinct texts. Both mention
            ' IPP with different wording and punctuation.
            msg_wrong_ipp_version = "Wrong IPP version!!!"
            ' "Off" stands alone here. msg_sleep_off and msg_key_describer_off carry their own
            ' complete wording and do not build on this field.
            msg_off = "Off"
            msg_rew_started = "Rewind started"
            msg_prev_paragraph = "Previous paragraph"
            ' "Play/Stop" is also written out literally inside the three delete-all confirm
            ' prompts. Changing this field leaves those prompts unchanged.
            msg_play_stop = "Play/Stop"
            msg_march = "March"
            msg_closing = "Closing"
            ' msg_number is lower case, like the other fragments, so it reads mid-sentence rather
            ' than as a standalone label.
            msg_number = "number"
            ' The text spells "TextNote" as one word here and in msg_prev_textnote. msg_text_note
            ' and the list texts use "Text note", so a text search for one form misses the other.
            msg_next_textnote = "Next TextNote"
            msg_goto_quotation = "Go to quotation"
            msg_enter_verse_no = "Enter verse number"
            msg_scroll_down = "Scroll down"
            ' Ends in a colon with no trailing space, so whatever is placed after it follows with
            ' no gap.
            msg_kd = "KD:"
            ' msg_level is the plain label. msg_next_move_level and msg_prev_move_level carry the
            ' full "move in level" wording themselves.
            msg_level = "Level"
            msg_total_time = "Total time"
            ' Book-type labels are spread through the list: msg_daisy2_book, msg_niso_book,
            ' msg_text_only_book, msg_daisy_audio and msg_daisy_text. Each is a complete label.
            msg_daisy2_book = "Daisy 2 Book"
            ' Validation has three texts: msg_enter_validation_code as the prompt, then this field
            ' and msg_wrong_validation_code as the two outcomes.
            msg_correct_validation_code = "Correct validation code"
            msg_prev_move_level = "Previous move in level"
            msg_all_annotations_removed = "All annotations removed"
            msg_prev_page = "Previous page"
            msg_insert_bookmark = "Insert bookmark"
            msg_book_number = "Book number"
            msg_save_window_options = "Save window options"
            msg_goto_track = "Go to track"
            ' Time units are kept as separate singular and plural entries: msg_minute and
            ' msg_minutes, msg_hour and msg_hours, msg_second and msg_seconds. Each form is stored
            ' with an initial capital.
            msg_minute = "Minute"
            ' The sleep texts include this expiry notice, msg_sleep_one_minuite_close, msg_sleep
            ' and msg_sleep_off. msg_minutes_remaining is a separate lower-case fragment.
            msg_sleep_counter_expired = "Sleep mode counter expired, closing"
            msg_annotations = "Annotations"
            msg_point = "Point"
            msg_please_wait = "Please wait"
            msg_time_elapsed = "Time elapsed"
            ' Book-key texts come as a set: expired, processed correctly, not processed and
            ' processing. msg_key_expired says "This key" without naming which key.
            msg_book_key_expired = "Book Key is expired"
            msg_goto_quick_bookmark = "Go to quick bookmark"
            msg_textnote_list = "Text note list"
            ' "Time jump" is a standalone label. It sits beside msg_time_elapsed,
            ' msg_time_remaining and msg_total_time.
            msg_time_jump = "Time jump"
            msg_user_key = "User Key"
            msg_goto_heading = "Go to heading"
            msg_prev_group = "Previous group"
            msg_other_audio = "Other Audio"
            msg_remove_textnote = "Remove text note"
            msg_unsupported_ipp = "Unsupported version of the IPP spec"
            msg_group = "Group"
            msg_enter_chapter_no = "Enter chapter number"
            msg_no_media = "No media"
            ' msg_thousand and msg_one_thousand are distinct entries, with different wording for
            ' the bare unit and the count of one.
            msg_thousand = "Thousand"
            msg_seconds = "Seconds"
            msg_hours = "Hours"
            ' msg_am and msg_pm are stored as "Am" and "Pm", with a capital first letter only.
            msg_am = "Am"
            msg_book_info = "Book info"
            ' Starts in lower case and has no number in it, so it reads as the tail of a longer
            ' message. msg_bookmark_in_book below is the singular form and must stay in step with
            ' it.
            msg_bookmarks_in_book = "bookmarks in this book"
            ' msg_pages and msg_page are plain labels. msg_no_page_in_book carries its own full
            ' sentence.
            msg_pages = "Pages"
            msg_goto_textnote = "Go to text note"
            msg_edit = "Edit"
            msg_ten_thousand = "Ten thousand"
            msg_update_bookshelf = "Update bookshelf"
            msg_invalid_entry = "Invalid entry"
            msg_annotation_list = "Annotation list"
            msg_ff_stopped = "Fast forward stopped"
            ' "Where am I" has no question mark, so it reads as a label rather than a question.
            msg_where_am_i = "Where am I"
            ' Kept exactly as written, including its leading characters.
            msg_no_serial_number = "__>No SerialNumber"
            msg_february = "February"
            msg_page_up = "Page up"
            ' "Audio Bookmark" capitalises both words. msg_record_audio_bookmark does the same.
            msg_audio_bookmark = "Audio Bookmark"
            msg_confirm = "Confirm"
            msg_windows_text = "Windows text"
            msg_move_back = "Move back"
            msg_remove_audio_note = "Remove audio note"
            msg_eject = "Eject"
            msg_fast_forward = "Fast forward"
            msg_next_move_level = "Next move in level"
            msg_quick_bookmark = "Quick bookmark"
            msg_prev_verse = "Previous verse"
            msg_insert_audio_note = "Insert audio note"
            ' This is a full sentence ending in a period. It is one of the few texts here that
            ' explains a limit rather than naming an action.
            msg_expiration_date_unsupported = "Expiration date unsupported by Portable players."
            msg_text_note = "Text note"
            msg_prev_phrase = "Previous phrase"
            msg_book_returned = "Book returned"
            ' msg_canceled holds the past-tense result "Cancelled". msg_cancel holds the command
            ' "Cancel", so the two are not interchangeable.
            msg_canceled = "Cancelled"
            msg_stop = "Stop"
            msg_user_key_not_processed = "User Key not processed"
            ' The "(s)" lets one text serve for both one and many annotations.
            msg_annotation = "annotation(s)"
            msg_next_group = "Next group"
            msg_insert_textnote = "Insert text note"
            msg_august = "August"
            ' This sleep warning counts down from one minute in fixed words. Its number is part of
            ' the text, not a placeholder.
            msg_sleep_one_minuite_close = "Sleep mode: one minute before closing"
            msg_book_key_not_processed = "Book Key not processed"
            msg_sleep = "Sleep"
            msg_start_position_set = "Start position set"
            msg_speed_down = "Speed down"
            msg_key_describer = "Key describer"
            msg_hour = "Hour"
            msg_minimize = "Minimize"
            msg_not_found = "Not found"
            ' msg_book_doesnt_exist, msg_chapter_doesnt_exist and msg_quotation_doesnt_exist are
            ' complete sentences. msg_does_not_exist is the bare lower-case fragment.
            msg_book_doesnt_exist = "Book doesn't exist"
            ' The highlight texts are msg_hilight_bookmark, msg_highlight, msg_insert_highlight,
            ' msg_remove_highlight, msg_goto_highlight and msg_highlight_list, plus the start and
            ' end bookmark pair.
            msg_hilight_bookmark = "Highlight bookmark"
            msg_sleep_off = "Sleep off"
            ' msg_close_book holds "Closing book" in the progressive form. msg_close holds "Close"
            ' and msg_closing holds "Closing", so each wording lives in its own field.
            msg_close_book = "Closing book"
            msg_goto = "Go to"
            msg_book = "Book"
            ' Plural of msg_book_on_media below. Both forms must be kept when the text changes.
            msg_books_on_media = "books on media"
            msg_heading = "Heading"
            ' "This key is expired" names no key type. msg_book_key_expired is the specific
            ' book-key form.
            msg_key_expired = "This key is expired"
            ' This prompt names the Play/Stop key. If the confirm key changes, this text and the
            ' two matching prompts for bookmarks and text notes must change with it.
            msg_delete_all_annotations_confirm = "All annotations in this book will be deleted. Please confirm with Play/Stop, or cancel with any other key"
            msg_bookmark = "Bookmark"
            msg_all_bookmarks_removed = "All bookmarks removed"
            msg_next_line = "Next line"
            msg_prev_chapter = "Previous chapter"
            msg_say_cur_word = "Say current word"
            msg_no_book = "No book"
            msg_annotation_in_book = "Annotation in this book"
            ' Each delete-all prompt belongs to a chain: for bookmarks, msg_remove_all_bookmarks
            ' is the action, this is the prompt and msg_all_bookmarks_removed is the result.
            ' Annotations and text notes follow the same chain.
            msg_delete_all_bookmarks_confirm = "All bookmarks in this book will be deleted. Please confirm with Play/Stop, or cancel with any other key"
            msg_daisy_audio = "Daisy audio"
            ' msg_dash, msg_minus and msg_point are short words for symbols. They sit apart from
            ' the number words.
            msg_dash = "Dash"
            msg_book_begin = "Beginning of book"
            msg_info = "Info"
            msg_minus = "Minus"
            msg_play = "Play"
            msg_quotation = "Quotation"
            msg_may = "May"
            msg_goto_annotation = "Go to annotation"
            msg_scroll_up = "Scroll up"
            msg_speed = "Speed"
            msg_next_paragraph = "Next paragraph"
            msg_chapter = "Chapter"
            ' msg_no_book_on_media is a full phrase. msg_book_on_media and msg_books_on_media are
            ' lower-case tails.
            msg_no_book_on_media = "No book on media"
            msg_next_annotation = "Next Annotation"
            msg_media_removed = "Media removed"
            ' "minutes remaining" starts in lower case, so it reads as a tail after a number.
            msg_minutes_remaining = "minutes remaining"
            msg_prev_heading = "Previous heading"
            msg_end_of_line = "End of line"
            msg_page = "Page"
            msg_january = "January"
            msg_enter_book_no = "Enter book number"
            msg_next_character = "Next character"
            msg_version = "Version"
            ' "Goto File" joins "Goto" into one word. The other go-to texts write "Go to".
            msg_goto_file = "Goto File"
            msg_november = "November"
            msg_book_loaded = "Book loaded"
            msg_spell_cur_word = "Spell current word"
            msg_history_list = "History list"
            msg_goto_note = "Go to note"
            msg_media_inserted = "Media inserted"
            msg_december = "December"
            msg_returning_book = "Returning book"
            msg_highlight = "Highlight"
            msg_goto_audio_note = "Go to audio note"
            msg_phrase = "Phrase"
            msg_september = "September"
            msg_time_remaining = "Time remaining"
            msg_daisy_text = "Daisy text"
            msg_niso_book = "NISO Book"
            msg_card = "Card"
            msg_playing_time_remaining = "Playing time remaining"
            ' Lower-case fragment with no subject, so it reads as the end of a longer message. The
            ' same holds for msg_inserted, msg_does_not_exist and msg_already_exists.
            msg_removed = "removed"
            msg_end_highlight_bookmark = "End hightlight bookmark"
            msg_insert_quick_bookmark = "Insert quick bookmark"
            msg_text_only_book = "Text only book"
            msg_prev_textnote = "Previous TextNote"
            msg_annotations_in_book = "Annotations in this book"
            msg_remove_bookmark = "Remove bookmark"
            ' This text is a full sentence naming a CRC check failure and its possible cause.
            msg_invalid_crc = "Invalid CRC, file may have been damaged"
            msg_bookshelf = "Bookshelf"
            ' msg_cd, msg_card and msg_internal are media-location labels. They stay separate from
            ' the media status texts such as msg_media_bad and msg_media_removed.
            msg_cd = "CD"
            msg_wrong_validation_code = "Wrong validation code"
            msg_volume = "Volume"
            ' Names the Play key as the only key that confirms. Any other key cancels.
            msg_return_book_confirm = "Press Play to return book, or any other key to cancel"
            msg_user_keys = "User Keys"
            msg_bookmark_list = "Bookmark list"
            ' The magic-number text capitalises "Magic" but not "number".
            msg_wrong_magic_number = "Wrong Magic number"
            msg_goto_end = "Go to end of book"
            msg_headings = "Headings"
            msg_april = "April"
            msg_process_book_key = "Processing Book Key"
            msg_autoplay = "Autoplay"
            msg_next_heading = "Next heading"
            msg_cancel = "Cancel"
            ' "Error with" ends without a space or colon, so joined text needs its own separator.
            ' For example, "Error with" & "Card" gives "Error withCard".
            msg_error_with = "Error with"
            msg_second = "Second"
            ' "Updating bookshelf please wait" has no comma. msg_loading_book places a comma
            ' before "please wait".
            msg_updating_bookshelf = "Updating bookshelf please wait"
            msg_completed = "Completed"
            msg_beginning_of_line = "Beginning of line"
            msg_enter_validation_code = "Enter validation code"
            msg_user_key_processed_ok = "User Key processed correctly"
            msg_reaching_quick_bookmark = "Reaching quick bookmark"
            msg_bookmarks = "Bookmarks"
            msg_books = "Books"
            msg_remove_all_annotations = "Remove all annotations"
            msg_verse = "Verse"
            msg_font_name = "Font name"
            msg_history = "History"
            msg_fast_rewind = "Rewind"
            msg_paragraph = "Paragraph"
            msg_goto_bookmark = "Go to bookmark"
            ' The field name says "no page in book", while the text is the full sentence "Book
            ' doesn't contain any page".
            msg_no_page_in_book = "Book doesn't contain any page"
            msg_return_book = "Return book"
            ' msg_audio_not_avaolable and msg_audio_not_supported are distinct texts with
            ' different meanings.
            msg_audio_not_avaolable = "Audio not available"
            msg_next_word = "Next word"
            msg_remove_all_bookmarks = "Remove all bookmarks in this book"
            msg_key_describer_on = "Key describer on"
            msg_close_history = "Close history list"
            msg_july = "July"
            ' This is the third confirm prompt. It uses the same wording and key name as the
            ' bookmark and annotation prompts.
            msg_delete_all_textnotes_confirm = "All text notes in this book will be deleted. Please confirm with Play/Stop, or cancel with any other key"
            msg_page_down = "Page down"
            msg_insert_highlight = "Insert highlight"
            msg_does_not_exist = "does not exist"
            msg_prev_book = "Previous book"
            ' New-book notices come in three forms: this singular text, msg_new_books_available
            ' for the plural and msg_spk_new_booklist for the booklist.
            msg_new_book_available = "New book available"
            msg_prev_annotation = "Previous Annotation"
            msg_goto_highlight = "Go to highlight"
            msg_goto_beginning = "Go to beginning of book"
            ' msg_histoy and msg_history both hold "History". They are separate fields, so
            ' changing one leaves the other unchanged.
            msg_histoy = "History"
            msg_pm = "Pm"
            msg_previous_line = "Previous line"
            msg_confirmed = "Confirmed"
            msg_rew_stopped = "Rewind stopped"
            msg_exit = "Exit"
            msg_end_of_book = "End of book"
            msg_not_processed = "Not processed"
            msg_undo = "Undo"
            msg_quick_bookmark_inserted = "Quick bookmark inserted"
            msg_minutes = "Minutes"
            msg_record = "Record"
            msg_redo = "Redo"
            msg_remove_annotation = "Remove annotation"
            msg_tone_down = "Tone down"
            msg_june = "June"
            msg_error_returning_book = "Error returning book"
            msg_book_on_media = "book on media"
            msg_audio_not_supported = "Audio not supported"
            msg_new_books_available = "New books available"
            msg_speed_up = "Speed up"
            msg_bookmark_in_book = "bookmark in this book"
            msg_book_key_processed_ok = "Book Key processed correctly"
            ' "One thousand" spells out the count of one. The bare msg_thousand holds just the
            ' unit.
            msg_one_thousand = "One thousand"
            msg_prev_bookmark = "Previous Bookmark"
            msg_word = "Word"
            ' msg_processed and msg_not_processed are generic outcome words. The user-key and
            ' book-key outcomes have their own longer texts.
            msg_processed = "Processed"
            msg_all_textnotes_removed = "All text notes removed"
            msg_reference_guide = "Reference guide"
            msg_inserted = "inserted"
            msg_title = "Title"
            msg_key_describer_off = "Key describer off"
            ' Ends in "=" with no space, so the serial number appended after it follows directly.
            msg_serial_number = "SerialNumber="
            ' This greeting is a complete phrase that names the product. It is not built from
            ' other fields.
            msg_welcome = "Welcome to Victor Reader"
            msg_media_bad = "Media bad"
            msg_previous_character = "Previous character"
            msg_next_bookmark = "Next Bookmark"
            msg_chapter_doesnt_exist = "Chapter doesn't exist"
            msg_next_verse = "Next verse"
            msg_getting_started = "Getting started"
            msg_next_page = "Next page"
            msg_next_phrase = "Next phrase"
            msg_close = "Close"
            msg_already_exists = "already exists"
            msg_notes = "Notes"
            msg_quotation_doesnt_exist = "Quotation doesn't exist"
            ' "Finding" is the in-progress partner of msg_found and msg_not_found.
            msg_finding = "Finding"
            msg_item = "Item"
            msg_tone = "Tone"
            msg_highlight_list = "Highlight list"
            msg_move_forward = "Move forward"
            msg_million = "Million"
            ' msg_book_key is the plain label. msg_user_key and msg_user_keys are its user-key
            ' counterparts, in singular and plural.
            msg_book_key = "Book Key"


            ' The app messages below come in pairs for speech and braille: spk is spoken, brl is
            ' shown. The braille text is kept much shorter than its spoken partner, for example
            ' "Stopping" against "Daisy Player is stopping, please wait...".
            msg_app_brl_default = "Daisy Reader"
            ' The spoken restart text adds "please wait". The braille partner on the next line is
            ' the single word "Restarting".
            msg_app_spk_player_restarting = "Daisy Player is restarting, please wait"
            msg_app_brl_player_restarting = "Restarting"
            ' msg_app_preparing_media has no spk or brl marker and ends in three dots. No separate
            ' braille form is assigned for it.
            msg_app_preparing_media = "Preparing the storage media..."
            ' Only the braille partner carries the {0} path placeholder. This spoken text holds no
            ' placeholder and can be used as it is.
            msg_spk_new_booklist = "New booklist available"
            ' This is a composite format string with one placeholder. It must go through
            ' String.Format with at least one argument, for example
            ' String.Format(msg_brl_new_booklist, "\Books") gives "Path: \Books". Printed as it
            ' is, it shows "{0}".
            msg_brl_new_booklist = "Path: {0}"
            ' This text is two sentences with no spk or brl marker, so a single text serves both
            ' outputs.
            msg_app_cannot_start_srv = "Cannot start daisy server. Check that the file exists."
            msg_app_spk_stopping_server = "Daisy Player is stopping, please wait..."
            msg_app_brl_stopping_server = "Stopping"
            ' This message ends with a yes-or-no question about restarting and has no separate
            ' braille form.
            msg_app_dsy_server_error = "Daisy Player has encountered an internal error. Do you want to restart the application?"
        End Sub

        ''' <summary>
        ''' The constructor assigns a value to every field declared here.
        ''' </summary>
        Public msg_start_highlight_bookmark As String
        ''' <summary>
        ''' Every field is Public and not ReadOnly, so any code holding an instance can replace a
        ''' text after construction. Fields read before the constructor runs are Nothing.
        ''' </summary>
        Public msg_found As String
        Public msg_audio_note_list As String
        Public msg_record_audio_bookmark As String
        Public msg_loading_book As String
        Public msg_normal_speed As String
        Public msg_beat As String
        Public msg_next_chapter As String
        Public msg_say_cur_line As String
        Public msg_october As String
        Public msg_returning_book_wait As String
        Public msg_volume_up As String
        Public msg_current_pos As String
        Public msg_card_unsafely_removed As String
        Public msg_previous_word As String
        Public msg_tone_up As String
        Public msg_volume_down As String
        Public msg_processing As String
        Public msg_next_book As String
        Public msg_remove_highlight As String
        Public msg_one_hundred As String
        Public msg_ff_started As String
        Public msg_internal As String
        Public msg_no_speech As String
        Public msg_remove_all_textnotes As String
        Public msg_hundred As String
        Public msg_line As String
        Public msg_goto_page As String
        Public msg_wrong_ipp_version As String
        Public msg_off As String
        Public msg_rew_started As String
        Public msg_prev_paragraph As String
        Public msg_play_stop As String
        Public msg_march As String
        Public msg_closing As String
        Public msg_number As String
        Public msg_next_textnote As String
        Public msg_goto_quotation As String
        Public msg_enter_verse_no As String
        Public msg_scroll_down As String
        ''' <summary>
        ''' msg_kd holds the fixed two-letter text with a trailing colon, as assigned in the
        ''' constructor.
        ''' </summary>
        Public msg_kd As String
        Public msg_level As String
        Public msg_total_time As String
        Public msg_daisy2_book As String
        Public msg_correct_validation_code As String
        Public msg_prev_move_level As String
        Public msg_all_annotations_removed As String
        Public msg_prev_page As String
        Public msg_insert_bookmark As String
        Public msg_book_number As String
        Public msg_save_window_options As String
        Public msg_goto_track As String
        Public msg_minute As String
        Public msg_sleep_counter_expired As String
        Public msg_annotations As String
        Public msg_point As String
        Public msg_please_wait As String
        Public msg_time_elapsed As String
        Public msg_book_key_expired As String
        Public msg_goto_quick_bookmark As String
        Public msg_textnote_list As String
        Public msg_time_jump As String
        Public msg_user_key As String
        Public msg_goto_heading As String
        Public msg_prev_group As String
        Public msg_other_audio As String
        Public msg_remove_textnote As String
        Public msg_unsupported_ipp As String
        Public msg_group As String
        Public msg_enter_chapter_no As String
        Public msg_no_media As String
        Public msg_thousand As String
        Public msg_seconds As String
        Public msg_hours As String
        Public msg_am As String
        Public msg_book_info As String
        Public msg_bookmarks_in_book As String
        Public msg_pages As String
        Public msg_goto_textnote As String
        Public msg_edit As String
        Public msg_ten_thousand As String
        Public msg_update_bookshelf As String
        Public msg_invalid_entry As String
        Public msg_annotation_list As String
        Public msg_ff_stopped As String
        Public msg_where_am_i As String
        ''' <summary>
        ''' msg_no_serial_number and msg_serial_number are declared apart but cover the two
        ''' serial-number cases.
        ''' </summary>
        Public msg_no_serial_number As String
        Public msg_february As String
        Public msg_page_up As String
        Public msg_audio_bookmark As String
        Public msg_confirm As String
        Public msg_windows_text As String
        Public msg_move_back As String
        Public msg_remove_audio_note As String
        Public msg_eject As String
        Public msg_fast_forward As String
        Public msg_next_move_level As String
        Public msg_quick_bookmark As String
        Public msg_prev_verse As String
        Public msg_insert_audio_note As String
        Public msg_expiration_date_unsupported As String
        Public msg_text_note As String
        Public msg_prev_phrase As String
        Public msg_book_returned As String
        Public msg_canceled As String
        Public msg_stop As String
        Public msg_user_key_not_processed As String
        Public msg_annotation As String
        Public msg_next_group As String
        Public msg_insert_textnote As String
        Public msg_august As String
        Public msg_sleep_one_minuite_close As String
        Public msg_book_key_not_processed As String
        Public msg_sleep As String
        Public msg_start_position_set As String
        Public msg_speed_down As String
        Public msg_key_describer As String
        Public msg_hour As String
        Public msg_minimize As String
        Public msg_not_found As String
        Public msg_book_doesnt_exist As String
        Public msg_hilight_bookmark As String
        Public msg_sleep_off As String
        Public msg_close_book As String
        Public msg_goto As String
        Public msg_book As String
        Public msg_books_on_media As String
        Public msg_heading As String
        Public msg_key_expired As String
        Public msg_delete_all_annotations_confirm As String
        Public msg_bookmark As String
        Public msg_all_bookmarks_removed As String
        Public msg_next_line As String
        Public msg_prev_chapter As String
        Public msg_say_cur_word As String
        Public msg_no_book As String
        Public msg_annotation_in_book As String
        Public msg_delete_all_bookmarks_confirm As String
        Public msg_daisy_audio As String
        Public msg_dash As String
        Public msg_book_begin As String
        Public msg_info As String
        Public msg_minus As String
        Public msg_play As String
        Public msg_quotation As String
        Public msg_may As String
        Public msg_goto_annotation As String
        Public msg_scroll_up As String
        Public msg_speed As String
        Public msg_next_paragraph As String
        Public msg_chapter As String
        Public msg_no_book_on_media As String
        Public msg_next_annotation As String
        Public msg_media_removed As String
        Public msg_minutes_remaining As String
        Public msg_prev_heading As String
        Public msg_end_of_line As String
        Public msg_page As String
        Public msg_january As String
        Public msg_enter_book_no As String
        Public msg_next_character As String
        Public msg_version As String
        Public msg_goto_file As String
        Public msg_november As String
        Public msg_book_loaded As String
        Public msg_spell_cur_word As String
        Public msg_history_list As String
        Public msg_goto_note As String
        Public msg_media_inserted As String
        Public msg_december As String
        Public msg_returning_book As String
        Public msg_highlight As String
        Public msg_goto_audio_note As String
        Public msg_phrase As String
        Public msg_september As String
        Public msg_time_remaining As String
        Public msg_daisy_text As String
        Public msg_niso_book As String
        Public msg_card As String
        Public msg_playing_time_remaining As String
        Public msg_removed As String
        Public msg_end_highlight_bookmark As String
        Public msg_insert_quick_bookmark As String
        Public msg_text_only_book As String
        Public msg_prev_textnote As String
        Public msg_annotations_in_book As String
        Public msg_remove_bookmark As String
        Public msg_invalid_crc As String
        Public msg_bookshelf As String
        Public msg_cd As String
        Public msg_wrong_validation_code As String
        Public msg_volume As String
        Public msg_return_book_confirm As String
        Public msg_user_keys As String
        Public msg_bookmark_list As String
        Public msg_wrong_magic_number As String
        Public msg_goto_end As String
        Public msg_headings As String
        Public msg_april As String
        Public msg_process_book_key As String
        Public msg_autoplay As String
        Public msg_next_heading As String
        Public msg_cancel As String
        Public msg_error_with As String
        Public msg_second As String
        Public msg_updating_bookshelf As String
        Public msg_completed As String
        Public msg_beginning_of_line As String
        Public msg_enter_validation_code As String
        Public msg_user_key_processed_ok As String
        Public msg_reaching_quick_bookmark As String
        Public msg_bookmarks As String
        Public msg_books As String
        Public msg_remove_all_annotations As String
        Public msg_verse As String
        Public msg_font_name As String
        Public msg_history As String
        Public msg_fast_rewind As String
        Public msg_paragraph As String
        Public msg_goto_bookmark As String
        Public msg_no_page_in_book As String
        Public msg_return_book As String
        Public msg_audio_not_avaolable As String
        Public msg_next_word As String
        Public msg_remove_all_bookmarks As String
        Public msg_key_describer_on As String
        Public msg_close_history As String
        Public msg_july As String
        Public msg_delete_all_textnotes_confirm As String
        Public msg_page_down As String
        Public msg_insert_highlight As String
        Public msg_does_not_exist As String
        Public msg_prev_book As String
        Public msg_new_book_available As String
        Public msg_prev_annotation As String
        Public msg_goto_highlight As String
        Public msg_goto_beginning As String
        ''' <summary>
        ''' msg_histoy sits beside msg_history in this list. Both hold the same text.
        ''' </summary>
        Public msg_histoy As String
        Public msg_pm As String
        Public msg_previous_line As String
        Public msg_confirmed As String
        Public msg_rew_stopped As String
        Public msg_exit As String
        Public msg_end_of_book As String
        Public msg_not_processed As String
        Public msg_undo As String
        Public msg_quick_bookmark_inserted As String
        Public msg_minutes As String
        Public msg_record As String
        Public msg_redo As String
        Public msg_remove_annotation As String
        Public msg_tone_down As String
        Public msg_june As String
        Public msg_error_returning_book As String
        Public msg_book_on_media As String
        Public msg_audio_not_supported As String
        Public msg_new_books_available As String
        Public msg_speed_up As String
        Public msg_bookmark_in_book As String
        Public msg_book_key_processed_ok As String
        Public msg_one_thousand As String
        Public msg_prev_bookmark As String
        Public msg_word As String
        Public msg_processed As String
        Public msg_all_textnotes_removed As String
        Public msg_reference_guide As String
        Public msg_inserted As String
        Public msg_title As String
        Public msg_key_describer_off As String
        Public msg_serial_number As String
        Public msg_welcome As String
        Public msg_media_bad As String
        Public msg_previous_character As String
        Public msg_next_bookmark As String
        Public msg_chapter_doesnt_exist As String
        Public msg_next_verse As String
        Public msg_getting_started As String
        Public msg_next_page As String
        Public msg_next_phrase As String
        Public msg_close As String
        Public msg_already_exists As String
        Public msg_notes As String
        Public msg_quotation_doesnt_exist As String
        Public msg_finding As String
        Public msg_item As String
        Public msg_tone As String
        Public msg_highlight_list As String
        Public msg_move_forward As String
        Public msg_million As String
        ''' <summary>
        ''' msg_book_key is the last player field. The app-level fields follow after the gap.
        ''' </summary>
        Public msg_book_key As String


        ''' <summary>
        ''' App-level messages, grouped apart from the player messages above.
        ''' </summary>
        Public msg_app_brl_default As String
        Public msg_app_spk_player_restarting As String
        Public msg_app_brl_player_restarting As String
        Public msg_app_preparing_media As String
        Public msg_spk_new_booklist As String
        ''' <summary>
        ''' This field holds a composite format string rather than final text.
        ''' </summary>
        Public msg_brl_new_booklist As String
        Public msg_app_cannot_start_srv As String
        Public msg_app_spk_stopping_server As String
        Public msg_app_brl_stopping_server As String
        ''' <summary>
        ''' msg_app_dsy_server_error is the last field the constructor assigns, matching the final
        ''' assignment there.
        ''' </summary>
        Public msg_app_dsy_server_error As String
    End Class
End Namespace
